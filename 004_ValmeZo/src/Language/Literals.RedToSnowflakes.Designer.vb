Namespace Language
Partial Public Class Literals

    Public Shared ReadOnly Property RedClock() As String
        Get
            Return ResourceManager.GetString("RedClock", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property ReferencedEntity() As String
        Get
            Return ResourceManager.GetString("ReferencedEntity", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property References() As String
        Get
            Return ResourceManager.GetString("References", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property ReferenceToNonExistentPropertyColon() As String
        Get
            Return ResourceManager.GetString("ReferenceToNonExistentPropertyColon", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property Refresh() As String
        Get
            Return ResourceManager.GetString("Refresh", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property RegionColon() As String
        Get
            Return ResourceManager.GetString("RegionColon", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property Register() As String
        Get
            Return ResourceManager.GetString("Register", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property RegisteredServers() As String
        Get
            Return ResourceManager.GetString("RegisteredServers", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property RegisteredServersColon() As String
        Get
            Return ResourceManager.GetString("RegisteredServersColon", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property RegisterProduct() As String
        Get
            Return ResourceManager.GetString("RegisterProduct", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property Registration() As String
        Get
            Return ResourceManager.GetString("Registration", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property RegistrationCompletedSuccessfully() As String
        Get
            Return ResourceManager.GetString("RegistrationCompletedSuccessfully", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property ReleaseCompletedColon() As String
        Get
            Return ResourceManager.GetString("ReleaseCompletedColon", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property ReloadFromDisc() As String
        Get
            Return ResourceManager.GetString("ReloadFromDisc", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property RemoveFromTheList() As String
        Get
            Return ResourceManager.GetString("RemoveFromTheList", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property RemoveKey() As String
        Get
            Return ResourceManager.GetString("RemoveKey", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property Rename() As String
        Get
            Return ResourceManager.GetString("Rename", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property RepeatedInstruction() As String
        Get
            Return ResourceManager.GetString("RepeatedInstruction", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property ReplaceByCalculation() As String
        Get
            Return ResourceManager.GetString("ReplaceByCalculation", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property ReplaceWith() As String
        Get
            Return ResourceManager.GetString("ReplaceWith", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property Report() As String
        Get
            Return ResourceManager.GetString("Report", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property ReportColon() As String
        Get
            Return ResourceManager.GetString("ReportColon", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property ReportManager() As String
        Get
            Return ResourceManager.GetString("ReportManager", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property ReportOptionsOfTypeParameterBetweenQuotesWasExpectedButGotOptionsOfTypeParameterBetweenQuotes() As String
        Get
            Return ResourceManager.GetString("ReportOptionsOfTypeParameterBetweenQuotesWasExpectedButGotOptionsOfTypeParameterBetweenQuotes", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property ReportParameter() As String
        Get
            Return ResourceManager.GetString("ReportParameter", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property ReportProperties() As String
        Get
            Return ResourceManager.GetString("ReportProperties", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property Reports() As String
        Get
            Return ResourceManager.GetString("Reports", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property ReportsFromCubesAreNotYetAvailable() As String
        Get
            Return ResourceManager.GetString("ReportsFromCubesAreNotYetAvailable", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property RepositoryColon() As String
        Get
            Return ResourceManager.GetString("RepositoryColon", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property RepresentationMode() As String
        Get
            Return ResourceManager.GetString("RepresentationMode", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property ResourceDirectoryNotExistsParameterBetweenQuotes() As String
        Get
            Return ResourceManager.GetString("ResourceDirectoryNotExistsParameterBetweenQuotes", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property ResourceNotFoundColon() As String
        Get
            Return ResourceManager.GetString("ResourceNotFoundColon", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property ResourceProperties() As String
        Get
            Return ResourceManager.GetString("ResourceProperties", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property RestoringDatabase() As String
        Get
            Return ResourceManager.GetString("RestoringDatabase", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property Restriction() As String
        Get
            Return ResourceManager.GetString("Restriction", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property RestrictionNameColonParameter() As String
        Get
            Return ResourceManager.GetString("RestrictionNameColonParameter", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property Restrictions() As String
        Get
            Return ResourceManager.GetString("Restrictions", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property RestrictionTypeColonParameter() As String
        Get
            Return ResourceManager.GetString("RestrictionTypeColonParameter", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property Result() As String
        Get
            Return ResourceManager.GetString("Result", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property ReturnedRecords() As String
        Get
            Return ResourceManager.GetString("ReturnedRecords", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property ReturnTypeColon() As String
        Get
            Return ResourceManager.GetString("ReturnTypeColon", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property Right() As String
        Get
            Return ResourceManager.GetString("Right", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property RightColon() As String
        Get
            Return ResourceManager.GetString("RightColon", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property RotationSchemeColon() As String
        Get
            Return ResourceManager.GetString("RotationSchemeColon", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property RotationSchemeNotDefined() As String
        Get
            Return ResourceManager.GetString("RotationSchemeNotDefined", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property RoutineProperties() As String
        Get
            Return ResourceManager.GetString("RoutineProperties", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property RowsHaveBeenObtainedParameter() As String
        Get
            Return ResourceManager.GetString("RowsHaveBeenObtainedParameter", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property RowSubtotalLocation() As String
        Get
            Return ResourceManager.GetString("RowSubtotalLocation", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property RtfFormat() As String
        Get
            Return ResourceManager.GetString("RtfFormat", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property RunACronoJob() As String
        Get
            Return ResourceManager.GetString("RunACronoJob", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property RunGarbageCollector() As String
        Get
            Return ResourceManager.GetString("RunGarbageCollector", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property Russia() As String
        Get
            Return ResourceManager.GetString("Russia", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property Russian() As String
        Get
            Return ResourceManager.GetString("Russian", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property S3BucketWhereUploadDirectoryMustBeSpecified() As String
        Get
            Return ResourceManager.GetString("S3BucketWhereUploadDirectoryMustBeSpecified", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property SampleColon() As String
        Get
            Return ResourceManager.GetString("SampleColon", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property Save() As String
        Get
            Return ResourceManager.GetString("Save", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property SaveAll() As String
        Get
            Return ResourceManager.GetString("SaveAll", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property SaveAs() As String
        Get
            Return ResourceManager.GetString("SaveAs", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property SaveConfigurationInAFolderOnComputer() As String
        Get
            Return ResourceManager.GetString("SaveConfigurationInAFolderOnComputer", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property SaveConfigurationInTheProfileOfEachUser() As String
        Get
            Return ResourceManager.GetString("SaveConfigurationInTheProfileOfEachUser", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property SaveInTheCloud() As String
        Get
            Return ResourceManager.GetString("SaveInTheCloud", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property SaveLocalLog() As String
        Get
            Return ResourceManager.GetString("SaveLocalLog", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property SaveLocally() As String
        Get
            Return ResourceManager.GetString("SaveLocally", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property SaveToServer() As String
        Get
            Return ResourceManager.GetString("SaveToServer", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property Scalar() As String
        Get
            Return ResourceManager.GetString("Scalar", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property ScalarQuery() As String
        Get
            Return ResourceManager.GetString("ScalarQuery", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property Scatter() As String
        Get
            Return ResourceManager.GetString("Scatter", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property ScatterChartsAtMostAllowThreeIndicatorsInOrderToShowTheXAxysYAxisAndThickness() As String
        Get
            Return ResourceManager.GetString("ScatterChartsAtMostAllowThreeIndicatorsInOrderToShowTheXAxysYAxisAndThickness", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property ScatterChartsNeedAtLeastTwoIndicatorsInOrderToShowTheXAxisAndYAxis() As String
        Get
            Return ResourceManager.GetString("ScatterChartsNeedAtLeastTwoIndicatorsInOrderToShowTheXAxisAndYAxis", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property ScheduleFiles() As String
        Get
            Return ResourceManager.GetString("ScheduleFiles", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property Scheme() As String
        Get
            Return ResourceManager.GetString("Scheme", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property Scientific() As String
        Get
            Return ResourceManager.GetString("Scientific", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property Search() As String
        Get
            Return ResourceManager.GetString("Search", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property SearchEllipsis() As String
        Get
            Return ResourceManager.GetString("SearchEllipsis", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property Secondary() As String
        Get
            Return ResourceManager.GetString("Secondary", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property SecondaryLanguagesColon() As String
        Get
            Return ResourceManager.GetString("SecondaryLanguagesColon", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property SecondaryYAxis() As String
        Get
            Return ResourceManager.GetString("SecondaryYAxis", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property SecretKeyColon() As String
        Get
            Return ResourceManager.GetString("SecretKeyColon", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property SecurityRestrictionColon() As String
        Get
            Return ResourceManager.GetString("SecurityRestrictionColon", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property SeeObjectThatUseThisParameter() As String
        Get
            Return ResourceManager.GetString("SeeObjectThatUseThisParameter", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property SelectACatalogWithWhichToBuildYourReport() As String
        Get
            Return ResourceManager.GetString("SelectACatalogWithWhichToBuildYourReport", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property SelectADimension() As String
        Get
            Return ResourceManager.GetString("SelectADimension", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property SelectADirectory() As String
        Get
            Return ResourceManager.GetString("SelectADirectory", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property SelectAnItemFromCatalog() As String
        Get
            Return ResourceManager.GetString("SelectAnItemFromCatalog", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property SelectAnObject() As String
        Get
            Return ResourceManager.GetString("SelectAnObject", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property SelectBusinessElementsTahtWillBeAllowedToChoosesWhenAskingTheParameter() As String
        Get
            Return ResourceManager.GetString("SelectBusinessElementsTahtWillBeAllowedToChoosesWhenAskingTheParameter", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property SelectCatalog() As String
        Get
            Return ResourceManager.GetString("SelectCatalog", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property SelectCronoServerFolder() As String
        Get
            Return ResourceManager.GetString("SelectCronoServerFolder", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property SelectedValueInParameterCausesRecursionSelectAnotherValue() As String
        Get
            Return ResourceManager.GetString("SelectedValueInParameterCausesRecursionSelectAnotherValue", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property SelectedValues() As String
        Get
            Return ResourceManager.GetString("SelectedValues", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property SelectedValuesUsesThisParameterSelectAnotherValueToAvoidRecursion() As String
        Get
            Return ResourceManager.GetString("SelectedValuesUsesThisParameterSelectAnotherValueToAvoidRecursion", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property SelectField() As String
        Get
            Return ResourceManager.GetString("SelectField", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property SelectGratherThanOrEqualToParameterInThisQuery() As String
        Get
            Return ResourceManager.GetString("SelectGratherThanOrEqualToParameterInThisQuery", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property SelectGreaterThanOrEqualTo() As String
        Get
            Return ResourceManager.GetString("SelectGreaterThanOrEqualTo", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property SelectLessThanOrEqualTo() As String
        Get
            Return ResourceManager.GetString("SelectLessThanOrEqualTo", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property SelectLessThanOrEqualToParameterInThisQuery() As String
        Get
            Return ResourceManager.GetString("SelectLessThanOrEqualToParameterInThisQuery", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property SelectLocation() As String
        Get
            Return ResourceManager.GetString("SelectLocation", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property SelectParameterInThisQuery() As String
        Get
            Return ResourceManager.GetString("SelectParameterInThisQuery", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property SelectParameterInThisReport() As String
        Get
            Return ResourceManager.GetString("SelectParameterInThisReport", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property SelectParameterInThisSheet() As String
        Get
            Return ResourceManager.GetString("SelectParameterInThisSheet", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property SelectSeveral() As String
        Get
            Return ResourceManager.GetString("SelectSeveral", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property SelectTheActionTypeYouWantCreate() As String
        Get
            Return ResourceManager.GetString("SelectTheActionTypeYouWantCreate", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property SelectTheCatalogLanguage() As String
        Get
            Return ResourceManager.GetString("SelectTheCatalogLanguage", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property SelectTheColumnsToDelete() As String
        Get
            Return ResourceManager.GetString("SelectTheColumnsToDelete", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property SelectTheFactTableOfTheNewSnowflake() As String
        Get
            Return ResourceManager.GetString("SelectTheFactTableOfTheNewSnowflake", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property SelectTheFileFromWhichWantImportTheReport() As String
        Get
            Return ResourceManager.GetString("SelectTheFileFromWhichWantImportTheReport", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property SelectTheImageFile() As String
        Get
            Return ResourceManager.GetString("SelectTheImageFile", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property SelectTheIndexesToDelete() As String
        Get
            Return ResourceManager.GetString("SelectTheIndexesToDelete", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property SelectTheJob() As String
        Get
            Return ResourceManager.GetString("SelectTheJob", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property SelectTheKeysToDelete() As String
        Get
            Return ResourceManager.GetString("SelectTheKeysToDelete", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property SelectTheProceduresToDelete() As String
        Get
            Return ResourceManager.GetString("SelectTheProceduresToDelete", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property SelectTheProjectDirectory() As String
        Get
            Return ResourceManager.GetString("SelectTheProjectDirectory", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property SelectTheReferencedEntityThisResourceWillReuseThatSameQueryParenthesesButWithOwnFilter() As String
        Get
            Return ResourceManager.GetString("SelectTheReferencedEntityThisResourceWillReuseThatSameQueryParenthesesButWithOwnFilter", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property SelectTheReportToImport() As String
        Get
            Return ResourceManager.GetString("SelectTheReportToImport", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property SelectTheSecurityTable() As String
        Get
            Return ResourceManager.GetString("SelectTheSecurityTable", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property SelectTheTablesToDelete() As String
        Get
            Return ResourceManager.GetString("SelectTheTablesToDelete", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property SelectTheType() As String
        Get
            Return ResourceManager.GetString("SelectTheType", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property SelectTheValuesToFilterBy() As String
        Get
            Return ResourceManager.GetString("SelectTheValuesToFilterBy", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property SelectTheVersionToInstall() As String
        Get
            Return ResourceManager.GetString("SelectTheVersionToInstall", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property SelectValues() As String
        Get
            Return ResourceManager.GetString("SelectValues", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property SelectYourCountry() As String
        Get
            Return ResourceManager.GetString("SelectYourCountry", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property SemiCircular() As String
        Get
            Return ResourceManager.GetString("SemiCircular", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property SendByEmail() As String
        Get
            Return ResourceManager.GetString("SendByEmail", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property SendEmailParameterBetweenParentheses() As String
        Get
            Return ResourceManager.GetString("SendEmailParameterBetweenParentheses", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property SenderNameColon() As String
        Get
            Return ResourceManager.GetString("SenderNameColon", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property SendMail() As String
        Get
            Return ResourceManager.GetString("SendMail", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property SequentialExecutionParenthesesParameterActions() As String
        Get
            Return ResourceManager.GetString("SequentialExecutionParenthesesParameterActions", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property SerieType() As String
        Get
            Return ResourceManager.GetString("SerieType", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property SerieTypeParameterBetweenQuoutesNotImplemented() As String
        Get
            Return ResourceManager.GetString("SerieTypeParameterBetweenQuoutesNotImplemented", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property Server() As String
        Get
            Return ResourceManager.GetString("Server", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property ServerBackupParameterBetweenParentheses() As String
        Get
            Return ResourceManager.GetString("ServerBackupParameterBetweenParentheses", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property ServerColon() As String
        Get
            Return ResourceManager.GetString("ServerColon", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property ServerExplorer() As String
        Get
            Return ResourceManager.GetString("ServerExplorer", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property ServerFolderParenthesesIisApplicationColon() As String
        Get
            Return ResourceManager.GetString("ServerFolderParenthesesIisApplicationColon", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property ServerForLocalCubes() As String
        Get
            Return ResourceManager.GetString("ServerForLocalCubes", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property ServerInformation() As String
        Get
            Return ResourceManager.GetString("ServerInformation", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property ServerNameColon() As String
        Get
            Return ResourceManager.GetString("ServerNameColon", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property ServerTypeColon() As String
        Get
            Return ResourceManager.GetString("ServerTypeColon", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property ServerUrlColon() As String
        Get
            Return ResourceManager.GetString("ServerUrlColon", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property ServerUrlNotSpecified() As String
        Get
            Return ResourceManager.GetString("ServerUrlNotSpecified", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property ServiceTypeColon() As String
        Get
            Return ResourceManager.GetString("ServiceTypeColon", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property SessionClosed() As String
        Get
            Return ResourceManager.GetString("SessionClosed", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property SessionInformation() As String
        Get
            Return ResourceManager.GetString("SessionInformation", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property SetAsPriorityPath() As String
        Get
            Return ResourceManager.GetString("SetAsPriorityPath", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property SetParameter() As String
        Get
            Return ResourceManager.GetString("SetParameter", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property SetUpAMailServerToSendAttachments() As String
        Get
            Return ResourceManager.GetString("SetUpAMailServerToSendAttachments", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property SetVersionParameterParenthesesParameterProjects() As String
        Get
            Return ResourceManager.GetString("SetVersionParameterParenthesesParameterProjects", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property SetVersionVersionUpperCasseBetweenSquareBracketsParenthesesParameterProjects() As String
        Get
            Return ResourceManager.GetString("SetVersionVersionUpperCasseBetweenSquareBracketsParenthesesParameterProjects", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property SheetParameter() As String
        Get
            Return ResourceManager.GetString("SheetParameter", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property SheetParameterBetweenQuotesCreatedCorrectly() As String
        Get
            Return ResourceManager.GetString("SheetParameterBetweenQuotesCreatedCorrectly", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property SheetParameterBetweenQuotesCreatedWithTheFollowingErrorsColonParameter() As String
        Get
            Return ResourceManager.GetString("SheetParameterBetweenQuotesCreatedWithTheFollowingErrorsColonParameter", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property SheetProperties() As String
        Get
            Return ResourceManager.GetString("SheetProperties", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property ShortNameColon() As String
        Get
            Return ResourceManager.GetString("ShortNameColon", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property Show() As String
        Get
            Return ResourceManager.GetString("Show", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property ShowAll() As String
        Get
            Return ResourceManager.GetString("ShowAll", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property ShowAllRows() As String
        Get
            Return ResourceManager.GetString("ShowAllRows", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property ShowAllRowsParenthesesShowAllRecordsEvenThoseWithoutData() As String
        Get
            Return ResourceManager.GetString("ShowAllRowsParenthesesShowAllRecordsEvenThoseWithoutData", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property ShowCallFlowOfTheMainProcedures() As String
        Get
            Return ResourceManager.GetString("ShowCallFlowOfTheMainProcedures", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property ShowCatalogDocumentation() As String
        Get
            Return ResourceManager.GetString("ShowCatalogDocumentation", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property ShowColumnHeaders() As String
        Get
            Return ResourceManager.GetString("ShowColumnHeaders", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property ShowColumnSelector() As String
        Get
            Return ResourceManager.GetString("ShowColumnSelector", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property ShowColumnSubtotals() As String
        Get
            Return ResourceManager.GetString("ShowColumnSubtotals", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property ShowColumnTotals() As String
        Get
            Return ResourceManager.GetString("ShowColumnTotals", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property ShowContent() As String
        Get
            Return ResourceManager.GetString("ShowContent", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property ShowCoordinates() As String
        Get
            Return ResourceManager.GetString("ShowCoordinates", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property ShowCronoSql() As String
        Get
            Return ResourceManager.GetString("ShowCronoSql", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property ShowData() As String
        Get
            Return ResourceManager.GetString("ShowData", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property ShowDdlFunctionalityParenthesesCreateModifyDatabaseStructure() As String
        Get
            Return ResourceManager.GetString("ShowDdlFunctionalityParenthesesCreateModifyDatabaseStructure", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property ShowDetailedError() As String
        Get
            Return ResourceManager.GetString("ShowDetailedError", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property ShowDetails() As String
        Get
            Return ResourceManager.GetString("ShowDetails", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property ShowDiagram() As String
        Get
            Return ResourceManager.GetString("ShowDiagram", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property ShowDocumentation() As String
        Get
            Return ResourceManager.GetString("ShowDocumentation", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property ShowDotNetModel() As String
        Get
            Return ResourceManager.GetString("ShowDotNetModel", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property ShowError() As String
        Get
            Return ResourceManager.GetString("ShowError", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property ShowExecutingQuery() As String
        Get
            Return ResourceManager.GetString("ShowExecutingQuery", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property ShowExecutionLog() As String
        Get
            Return ResourceManager.GetString("ShowExecutionLog", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property ShowFilters() As String
        Get
            Return ResourceManager.GetString("ShowFilters", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property ShowGrouping() As String
        Get
            Return ResourceManager.GetString("ShowGrouping", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property ShowGroups() As String
        Get
            Return ResourceManager.GetString("ShowGroups", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property ShowHorizontalLines() As String
        Get
            Return ResourceManager.GetString("ShowHorizontalLines", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property ShowHundred() As String
        Get
            Return ResourceManager.GetString("ShowHundred", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property ShowHyperlinkShowBetweenQuotes() As String
        Get
            Return ResourceManager.GetString("ShowHyperlinkShowBetweenQuotes", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property ShowImageGeneratedByQuickChart() As String
        Get
            Return ResourceManager.GetString("ShowImageGeneratedByQuickChart", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property ShowingMainWindow() As String
        Get
            Return ResourceManager.GetString("ShowingMainWindow", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property ShowingPartialResults() As String
        Get
            Return ResourceManager.GetString("ShowingPartialResults", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property ShowJson() As String
        Get
            Return ResourceManager.GetString("ShowJson", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property ShowLabels() As String
        Get
            Return ResourceManager.GetString("ShowLabels", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property ShowLastEventLog() As String
        Get
            Return ResourceManager.GetString("ShowLastEventLog", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property ShowLegend() As String
        Get
            Return ResourceManager.GetString("ShowLegend", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property ShowLoadsButton() As String
        Get
            Return ResourceManager.GetString("ShowLoadsButton", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property ShowLog() As String
        Get
            Return ResourceManager.GetString("ShowLog", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property ShowNavigationControls() As String
        Get
            Return ResourceManager.GetString("ShowNavigationControls", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property ShowPoints() As String
        Get
            Return ResourceManager.GetString("ShowPoints", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property ShowPositionLines() As String
        Get
            Return ResourceManager.GetString("ShowPositionLines", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property ShowProcedureList() As String
        Get
            Return ResourceManager.GetString("ShowProcedureList", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property ShowProjectFiles() As String
        Get
            Return ResourceManager.GetString("ShowProjectFiles", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property ShowQueriesHistory() As String
        Get
            Return ResourceManager.GetString("ShowQueriesHistory", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property ShowQuery() As String
        Get
            Return ResourceManager.GetString("ShowQuery", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property ShowReport() As String
        Get
            Return ResourceManager.GetString("ShowReport", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property ShowRowHeaders() As String
        Get
            Return ResourceManager.GetString("ShowRowHeaders", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property ShowRowSubtotals() As String
        Get
            Return ResourceManager.GetString("ShowRowSubtotals", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property ShowRowTotals() As String
        Get
            Return ResourceManager.GetString("ShowRowTotals", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property ShowScale() As String
        Get
            Return ResourceManager.GetString("ShowScale", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property ShowSearchBox() As String
        Get
            Return ResourceManager.GetString("ShowSearchBox", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property ShowSheets() As String
        Get
            Return ResourceManager.GetString("ShowSheets", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property ShowSql() As String
        Get
            Return ResourceManager.GetString("ShowSql", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property ShowSummations() As String
        Get
            Return ResourceManager.GetString("ShowSummations", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property ShowTheTextInSeparateWindow() As String
        Get
            Return ResourceManager.GetString("ShowTheTextInSeparateWindow", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property ShowTypescript() As String
        Get
            Return ResourceManager.GetString("ShowTypescript", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property ShowValues() As String
        Get
            Return ResourceManager.GetString("ShowValues", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property ShowValuesParenthesesOnlyHundredRows() As String
        Get
            Return ResourceManager.GetString("ShowValuesParenthesesOnlyHundredRows", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property ShowVerificationErrors() As String
        Get
            Return ResourceManager.GetString("ShowVerificationErrors", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property ShowVerticalLines() As String
        Get
            Return ResourceManager.GetString("ShowVerticalLines", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property ShowWarnings() As String
        Get
            Return ResourceManager.GetString("ShowWarnings", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property ShowXmlDefinition() As String
        Get
            Return ResourceManager.GetString("ShowXmlDefinition", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property SierraLeone() As String
        Get
            Return ResourceManager.GetString("SierraLeone", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property SignIn() As String
        Get
            Return ResourceManager.GetString("SignIn", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property SignOut() As String
        Get
            Return ResourceManager.GetString("SignOut", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property SimpleSelection() As String
        Get
            Return ResourceManager.GetString("SimpleSelection", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property SingleDate() As String
        Get
            Return ResourceManager.GetString("SingleDate", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property SiteProperties() As String
        Get
            Return ResourceManager.GetString("SiteProperties", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property SizeProportionalToTheIndicator() As String
        Get
            Return ResourceManager.GetString("SizeProportionalToTheIndicator", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property SmtpServerColon() As String
        Get
            Return ResourceManager.GetString("SmtpServerColon", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property Snowflakes() As String
        Get
            Return ResourceManager.GetString("Snowflakes", resourceCulture)
        End Get
    End Property

End Class
End Namespace
