Namespace Language
Partial Public Class Literals

    Public Shared ReadOnly Property DetailTableColon() As String
        Get
            Return ResourceManager.GetString("DetailTableColon", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property DeveloperMode() As String
        Get
            Return ResourceManager.GetString("DeveloperMode", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property DeviceIdentifierColonParameter() As String
        Get
            Return ResourceManager.GetString("DeviceIdentifierColonParameter", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property Diagram() As String
        Get
            Return ResourceManager.GetString("Diagram", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property Dictionary() As String
        Get
            Return ResourceManager.GetString("Dictionary", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property Dimension() As String
        Get
            Return ResourceManager.GetString("Dimension", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property DimensionColon() As String
        Get
            Return ResourceManager.GetString("DimensionColon", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property DirectoryColon() As String
        Get
            Return ResourceManager.GetString("DirectoryColon", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property DirectoryNotFoundExceptionMessage() As String
        Get
            Return ResourceManager.GetString("DirectoryNotFoundExceptionMessage", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property DirectoryNotFoundOrNotAccessibleExceptionMessage() As String
        Get
            Return ResourceManager.GetString("DirectoryNotFoundOrNotAccessibleExceptionMessage", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property DirectoryToUploadMustBeDefined() As String
        Get
            Return ResourceManager.GetString("DirectoryToUploadMustBeDefined", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property DirectQueriesFromSydadexAnalysis() As String
        Get
            Return ResourceManager.GetString("DirectQueriesFromSydadexAnalysis", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property Disable() As String
        Get
            Return ResourceManager.GetString("Disable", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property Disabled() As String
        Get
            Return ResourceManager.GetString("Disabled", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property DisableFilter() As String
        Get
            Return ResourceManager.GetString("DisableFilter", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property DisableParenthesesParameterColumns() As String
        Get
            Return ResourceManager.GetString("DisableParenthesesParameterColumns", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property DiscardChanges() As String
        Get
            Return ResourceManager.GetString("DiscardChanges", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property Display() As String
        Get
            Return ResourceManager.GetString("Display", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property DisplayAsList() As String
        Get
            Return ResourceManager.GetString("DisplayAsList", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property DisplayAsTree() As String
        Get
            Return ResourceManager.GetString("DisplayAsTree", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property DisplaysTheApplicationConfiguration() As String
        Get
            Return ResourceManager.GetString("DisplaysTheApplicationConfiguration", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property DisplaysThisHelp() As String
        Get
            Return ResourceManager.GetString("DisplaysThisHelp", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property Distinct() As String
        Get
            Return ResourceManager.GetString("Distinct", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property DivideByParameter() As String
        Get
            Return ResourceManager.GetString("DivideByParameter", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property Document() As String
        Get
            Return ResourceManager.GetString("Document", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property Documentation() As String
        Get
            Return ResourceManager.GetString("Documentation", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property DocumentationFilesLocationColon() As String
        Get
            Return ResourceManager.GetString("DocumentationFilesLocationColon", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property DocumentationNotConfiguredOnThisCatalog() As String
        Get
            Return ResourceManager.GetString("DocumentationNotConfiguredOnThisCatalog", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property DocumentationUrlBetweenParenthesesColon() As String
        Get
            Return ResourceManager.GetString("DocumentationUrlBetweenParenthesesColon", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property DocumentLocation() As String
        Get
            Return ResourceManager.GetString("DocumentLocation", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property DocumentNameColon() As String
        Get
            Return ResourceManager.GetString("DocumentNameColon", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property DocumentPassword() As String
        Get
            Return ResourceManager.GetString("DocumentPassword", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property DocumentProperties() As String
        Get
            Return ResourceManager.GetString("DocumentProperties", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property DomainColon() As String
        Get
            Return ResourceManager.GetString("DomainColon", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property DominicanRepublic() As String
        Get
            Return ResourceManager.GetString("DominicanRepublic", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property DoNotFilterOnThisSheet() As String
        Get
            Return ResourceManager.GetString("DoNotFilterOnThisSheet", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property DoNothing() As String
        Get
            Return ResourceManager.GetString("DoNothing", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property DoNotUpperCase() As String
        Get
            Return ResourceManager.GetString("DoNotUpperCase", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property Donut() As String
        Get
            Return ResourceManager.GetString("Donut", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property DoubleClickActionColon() As String
        Get
            Return ResourceManager.GetString("DoubleClickActionColon", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property DoubleHypensQueryExecutionHasNotStarted() As String
        Get
            Return ResourceManager.GetString("DoubleHypensQueryExecutionHasNotStarted", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property DoubleHyphenEndTimeColonParameter() As String
        Get
            Return ResourceManager.GetString("DoubleHyphenEndTimeColonParameter", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property DoubleHyphenNumberOfRecordsColonParameter() As String
        Get
            Return ResourceManager.GetString("DoubleHyphenNumberOfRecordsColonParameter", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property DoubleHyphenParameter() As String
        Get
            Return ResourceManager.GetString("DoubleHyphenParameter", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property DoubleHyphenSqlGenerationTimeColonParameterMs() As String
        Get
            Return ResourceManager.GetString("DoubleHyphenSqlGenerationTimeColonParameterMs", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property DoubleHyphenStartTimeColonParameter() As String
        Get
            Return ResourceManager.GetString("DoubleHyphenStartTimeColonParameter", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property DoubleHyphenTotalTimeColonParameterSeconds() As String
        Get
            Return ResourceManager.GetString("DoubleHyphenTotalTimeColonParameterSeconds", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property DoUpperCase() As String
        Get
            Return ResourceManager.GetString("DoUpperCase", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property Down() As String
        Get
            Return ResourceManager.GetString("Down", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property Download() As String
        Get
            Return ResourceManager.GetString("Download", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property DownloadCancelledByUser() As String
        Get
            Return ResourceManager.GetString("DownloadCancelledByUser", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property DownloadColon() As String
        Get
            Return ResourceManager.GetString("DownloadColon", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property DownloadComplete() As String
        Get
            Return ResourceManager.GetString("DownloadComplete", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property DownloadDirectory() As String
        Get
            Return ResourceManager.GetString("DownloadDirectory", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property DownloadDirectoryColon() As String
        Get
            Return ResourceManager.GetString("DownloadDirectoryColon", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property DownloadedParameter() As String
        Get
            Return ResourceManager.GetString("DownloadedParameter", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property DownloadingUpdateParameterParenthesesParameter() As String
        Get
            Return ResourceManager.GetString("DownloadingUpdateParameterParenthesesParameter", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property DownloadOfParameterIntoParameterBetweenQuotesStarts() As String
        Get
            Return ResourceManager.GetString("DownloadOfParameterIntoParameterBetweenQuotesStarts", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property DownloadSizeColon() As String
        Get
            Return ResourceManager.GetString("DownloadSizeColon", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property DragHereToCreateAFilter() As String
        Get
            Return ResourceManager.GetString("DragHereToCreateAFilter", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property DragHereToCreateASheetFilter() As String
        Get
            Return ResourceManager.GetString("DragHereToCreateASheetFilter", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property DragToTheRightPanelTheColumnsByWhichWantSortTheQuery() As String
        Get
            Return ResourceManager.GetString("DragToTheRightPanelTheColumnsByWhichWantSortTheQuery", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property DropDownSelector() As String
        Get
            Return ResourceManager.GetString("DropDownSelector", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property DropProcedureParameter() As String
        Get
            Return ResourceManager.GetString("DropProcedureParameter", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property DropTableParameter() As String
        Get
            Return ResourceManager.GetString("DropTableParameter", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property DropTables() As String
        Get
            Return ResourceManager.GetString("DropTables", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property DropViewParameter() As String
        Get
            Return ResourceManager.GetString("DropViewParameter", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property DsnOrConnectionStringColon() As String
        Get
            Return ResourceManager.GetString("DsnOrConnectionStringColon", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property DuplicateEnvironment() As String
        Get
            Return ResourceManager.GetString("DuplicateEnvironment", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property DuplicateItem() As String
        Get
            Return ResourceManager.GetString("DuplicateItem", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property DuplicatePanel() As String
        Get
            Return ResourceManager.GetString("DuplicatePanel", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property DuplicateReport() As String
        Get
            Return ResourceManager.GetString("DuplicateReport", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property DuplicateSheet() As String
        Get
            Return ResourceManager.GetString("DuplicateSheet", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property Duration() As String
        Get
            Return ResourceManager.GetString("Duration", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property DurationColonParameterS() As String
        Get
            Return ResourceManager.GetString("DurationColonParameterS", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property DynamicTable() As String
        Get
            Return ResourceManager.GetString("DynamicTable", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property EachRowActionExecutedSuccessfully() As String
        Get
            Return ResourceManager.GetString("EachRowActionExecutedSuccessfully", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property Echo() As String
        Get
            Return ResourceManager.GetString("Echo", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property Ecuador() As String
        Get
            Return ResourceManager.GetString("Ecuador", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property Edit() As String
        Get
            Return ResourceManager.GetString("Edit", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property EditBinding() As String
        Get
            Return ResourceManager.GetString("EditBinding", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property EditCatalogDocumentation() As String
        Get
            Return ResourceManager.GetString("EditCatalogDocumentation", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property EditConnection() As String
        Get
            Return ResourceManager.GetString("EditConnection", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property EditCube() As String
        Get
            Return ResourceManager.GetString("EditCube", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property EditDocumentation() As String
        Get
            Return ResourceManager.GetString("EditDocumentation", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property EditedFileParameterBetweenAccents() As String
        Get
            Return ResourceManager.GetString("EditedFileParameterBetweenAccents", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property EditEnvironment() As String
        Get
            Return ResourceManager.GetString("EditEnvironment", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property EditExpression() As String
        Get
            Return ResourceManager.GetString("EditExpression", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property EditManually() As String
        Get
            Return ResourceManager.GetString("EditManually", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property EditQuery() As String
        Get
            Return ResourceManager.GetString("EditQuery", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property EditReport() As String
        Get
            Return ResourceManager.GetString("EditReport", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property EditServer() As String
        Get
            Return ResourceManager.GetString("EditServer", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property EditView() As String
        Get
            Return ResourceManager.GetString("EditView", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property ElementTypeColon() As String
        Get
            Return ResourceManager.GetString("ElementTypeColon", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property ElSalvador() As String
        Get
            Return ResourceManager.GetString("ElSalvador", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property EmailColon() As String
        Get
            Return ResourceManager.GetString("EmailColon", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property EmailColonParameter() As String
        Get
            Return ResourceManager.GetString("EmailColonParameter", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property EmailConfiguration() As String
        Get
            Return ResourceManager.GetString("EmailConfiguration", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property EmailCredentials() As String
        Get
            Return ResourceManager.GetString("EmailCredentials", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property EmailNotSendedParenthesesBecauseIsTesting() As String
        Get
            Return ResourceManager.GetString("EmailNotSendedParenthesesBecauseIsTesting", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property EmailSended() As String
        Get
            Return ResourceManager.GetString("EmailSended", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property EmailSentToParameter() As String
        Get
            Return ResourceManager.GetString("EmailSentToParameter", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property EmergencyStart() As String
        Get
            Return ResourceManager.GetString("EmergencyStart", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property EmfImage() As String
        Get
            Return ResourceManager.GetString("EmfImage", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property Enable() As String
        Get
            Return ResourceManager.GetString("Enable", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property EnableApi() As String
        Get
            Return ResourceManager.GetString("EnableApi", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property Enabled() As String
        Get
            Return ResourceManager.GetString("Enabled", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property EnableFilter() As String
        Get
            Return ResourceManager.GetString("EnableFilter", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property EnableParenthesesParameterColumns() As String
        Get
            Return ResourceManager.GetString("EnableParenthesesParameterColumns", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property EnableSsl() As String
        Get
            Return ResourceManager.GetString("EnableSsl", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property EndActionExecutedSuccessfully() As String
        Get
            Return ResourceManager.GetString("EndActionExecutedSuccessfully", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property EndDate() As String
        Get
            Return ResourceManager.GetString("EndDate", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property EndDateColon() As String
        Get
            Return ResourceManager.GetString("EndDateColon", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property EndpointColon() As String
        Get
            Return ResourceManager.GetString("EndpointColon", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property EndProcess() As String
        Get
            Return ResourceManager.GetString("EndProcess", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property EndsWith() As String
        Get
            Return ResourceManager.GetString("EndsWith", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property EndTimeColon() As String
        Get
            Return ResourceManager.GetString("EndTimeColon", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property English() As String
        Get
            Return ResourceManager.GetString("English", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property EnsureTheIisServerIsStoppedAtThisTime() As String
        Get
            Return ResourceManager.GetString("EnsureTheIisServerIsStoppedAtThisTime", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property EnterAContactEmail() As String
        Get
            Return ResourceManager.GetString("EnterAContactEmail", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property EnterBasicInformationForTheNewETLProjectDotTheProjectIsSavedFnFolderAndContainsAllCodeNeededToCreateDataDarehouseFromOneOrMoreSources() As String
        Get
            Return ResourceManager.GetString("EnterBasicInformationForTheNewETLProjectDotTheProjectIsSavedFnFolderAndContainsAll" &
                    "CodeNeededToCreateDataDarehouseFromOneOrMoreSources", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property EnterTheLicenseNumber() As String
        Get
            Return ResourceManager.GetString("EnterTheLicenseNumber", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property EnterTheVariableParametersOfThisDocument() As String
        Get
            Return ResourceManager.GetString("EnterTheVariableParametersOfThisDocument", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property EnterYourCity() As String
        Get
            Return ResourceManager.GetString("EnterYourCity", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property EnterYourLicenseNumber() As String
        Get
            Return ResourceManager.GetString("EnterYourLicenseNumber", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property EnterYourName() As String
        Get
            Return ResourceManager.GetString("EnterYourName", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property EntityAlreadyAssociatedWithDatabase() As String
        Get
            Return ResourceManager.GetString("EntityAlreadyAssociatedWithDatabase", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property EntityColon() As String
        Get
            Return ResourceManager.GetString("EntityColon", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property EntityNotAssociatedWithDatabase() As String
        Get
            Return ResourceManager.GetString("EntityNotAssociatedWithDatabase", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property EntityWithName() As String
        Get
            Return ResourceManager.GetString("EntityWithName", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property Environment() As String
        Get
            Return ResourceManager.GetString("Environment", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property EnvironmentInformation() As String
        Get
            Return ResourceManager.GetString("EnvironmentInformation", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property EnvironmentProperties() As String
        Get
            Return ResourceManager.GetString("EnvironmentProperties", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property Environments() As String
        Get
            Return ResourceManager.GetString("Environments", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property EnvironmentSubstitutionsColon() As String
        Get
            Return ResourceManager.GetString("EnvironmentSubstitutionsColon", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property Equal() As String
        Get
            Return ResourceManager.GetString("Equal", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property EquatorialGuinea() As String
        Get
            Return ResourceManager.GetString("EquatorialGuinea", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property EquivalentFields() As String
        Get
            Return ResourceManager.GetString("EquivalentFields", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property ErrorColon() As String
        Get
            Return ResourceManager.GetString("ErrorColon", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property ErrorCreatingView() As String
        Get
            Return ResourceManager.GetString("ErrorCreatingView", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property ErrorDisplayingRequestResultParameterBetweenQuotes() As String
        Get
            Return ResourceManager.GetString("ErrorDisplayingRequestResultParameterBetweenQuotes", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property ErrorGettingParameter() As String
        Get
            Return ResourceManager.GetString("ErrorGettingParameter", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property ErrorInFileParameter() As String
        Get
            Return ResourceManager.GetString("ErrorInFileParameter", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property ErrorInsertingDataColonParameterParameter() As String
        Get
            Return ResourceManager.GetString("ErrorInsertingDataColonParameterParameter", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property ErrorInstallingSydadexServer() As String
        Get
            Return ResourceManager.GetString("ErrorInstallingSydadexServer", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property ErrorLocatingResourceColon() As String
        Get
            Return ResourceManager.GetString("ErrorLocatingResourceColon", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property ErrorMessage() As String
        Get
            Return ResourceManager.GetString("ErrorMessage", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property ErrorOccurredDuringCubeCreation() As String
        Get
            Return ResourceManager.GetString("ErrorOccurredDuringCubeCreation", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property ErrorParameterParameter() As String
        Get
            Return ResourceManager.GetString("ErrorParameterParameter", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property ErrorReadingParameter() As String
        Get
            Return ResourceManager.GetString("ErrorReadingParameter", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property ErrorReadingWritingColonParameter() As String
        Get
            Return ResourceManager.GetString("ErrorReadingWritingColonParameter", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property ErrorsHaveBeenFoundInSomeBusinessItems() As String
        Get
            Return ResourceManager.GetString("ErrorsHaveBeenFoundInSomeBusinessItems", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property ErrorWhileSendingEmailParameterBetweenParentheses_() As String
        Get
            Return ResourceManager.GetString("ErrorWhileSendingEmailParameterBetweenParentheses.", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property EtlFiles() As String
        Get
            Return ResourceManager.GetString("EtlFiles", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property EtlOptions() As String
        Get
            Return ResourceManager.GetString("EtlOptions", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property Eula() As String
        Get
            Return ResourceManager.GetString("Eula", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property EventCreatedColon() As String
        Get
            Return ResourceManager.GetString("EventCreatedColon", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property EventSavedOnCalendasColon() As String
        Get
            Return ResourceManager.GetString("EventSavedOnCalendasColon", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property ExampleColonFilterPatterns() As String
        Get
            Return ResourceManager.GetString("ExampleColonFilterPatterns", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property ExcelFileWithSeveralTableCannotUseUseExcelFilenameAsTableName() As String
        Get
            Return ResourceManager.GetString("ExcelFileWithSeveralTableCannotUseUseExcelFilenameAsTableName", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property ExcelTableDump() As String
        Get
            Return ResourceManager.GetString("ExcelTableDump", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property ExceptionInParameter() As String
        Get
            Return ResourceManager.GetString("ExceptionInParameter", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property ExclamationSeeYou() As String
        Get
            Return ResourceManager.GetString("ExclamationSeeYou", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property ExclamationThanksForUsingSydadex() As String
        Get
            Return ResourceManager.GetString("ExclamationThanksForUsingSydadex", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property ExclamationWelcome() As String
        Get
            Return ResourceManager.GetString("ExclamationWelcome", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property Exclude() As String
        Get
            Return ResourceManager.GetString("Exclude", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property ExcludedTablesColon() As String
        Get
            Return ResourceManager.GetString("ExcludedTablesColon", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property ExcludeFromTheProject() As String
        Get
            Return ResourceManager.GetString("ExcludeFromTheProject", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property ExcludeParameterInThisQuery() As String
        Get
            Return ResourceManager.GetString("ExcludeParameterInThisQuery", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property ExcludeParameterInThisReport() As String
        Get
            Return ResourceManager.GetString("ExcludeParameterInThisReport", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property ExcludeParameterInThisSheet() As String
        Get
            Return ResourceManager.GetString("ExcludeParameterInThisSheet", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property ExecutableColon() As String
        Get
            Return ResourceManager.GetString("ExecutableColon", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property ExecutableFiles() As String
        Get
            Return ResourceManager.GetString("ExecutableFiles", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property Execute() As String
        Get
            Return ResourceManager.GetString("Execute", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property Executed() As String
        Get
            Return ResourceManager.GetString("Executed", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property ExecuteFromHere() As String
        Get
            Return ResourceManager.GetString("ExecuteFromHere", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property ExecuteLoad() As String
        Get
            Return ResourceManager.GetString("ExecuteLoad", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property ExecuteLoads() As String
        Get
            Return ResourceManager.GetString("ExecuteLoads", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property ExecuteOnCommandLine() As String
        Get
            Return ResourceManager.GetString("ExecuteOnCommandLine", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property ExecuteParameterBetweenQuotes() As String
        Get
            Return ResourceManager.GetString("ExecuteParameterBetweenQuotes", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property ExecuteProcedureParameterBetweenQuotes() As String
        Get
            Return ResourceManager.GetString("ExecuteProcedureParameterBetweenQuotes", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property ExecuteQueriesAutomatically() As String
        Get
            Return ResourceManager.GetString("ExecuteQueriesAutomatically", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property ExecuteThisJob() As String
        Get
            Return ResourceManager.GetString("ExecuteThisJob", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property Executing() As String
        Get
            Return ResourceManager.GetString("Executing", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property ExecutingActions() As String
        Get
            Return ResourceManager.GetString("ExecutingActions", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property ExecutingElipsis() As String
        Get
            Return ResourceManager.GetString("ExecutingElipsis", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property ExecutingRowParameter() As String
        Get
            Return ResourceManager.GetString("ExecutingRowParameter", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property ExecutingTheQuery() As String
        Get
            Return ResourceManager.GetString("ExecutingTheQuery", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property ExecutionComplete() As String
        Get
            Return ResourceManager.GetString("ExecutionComplete", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property ExecutionCompleteWithUnexpectedExitCode() As String
        Get
            Return ResourceManager.GetString("ExecutionCompleteWithUnexpectedExitCode", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property ExecutionDirectoryColon() As String
        Get
            Return ResourceManager.GetString("ExecutionDirectoryColon", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property ExpandAll() As String
        Get
            Return ResourceManager.GetString("ExpandAll", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property ExpandChildren() As String
        Get
            Return ResourceManager.GetString("ExpandChildren", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property ExpectedVersion() As String
        Get
            Return ResourceManager.GetString("ExpectedVersion", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property ExpirationDateColon() As String
        Get
            Return ResourceManager.GetString("ExpirationDateColon", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property ExpiredLicense() As String
        Get
            Return ResourceManager.GetString("ExpiredLicense", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property Explorer() As String
        Get
            Return ResourceManager.GetString("Explorer", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property Export() As String
        Get
            Return ResourceManager.GetString("Export", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property ExportCsv() As String
        Get
            Return ResourceManager.GetString("ExportCsv", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property ExportFinishedParenthesesParameterRows() As String
        Get
            Return ResourceManager.GetString("ExportFinishedParenthesesParameterRows", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property ExportFolderColon() As String
        Get
            Return ResourceManager.GetString("ExportFolderColon", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property ExportInTheTemporaryFolder() As String
        Get
            Return ResourceManager.GetString("ExportInTheTemporaryFolder", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property ExpressionAlreadyBeenSetted() As String
        Get
            Return ResourceManager.GetString("ExpressionAlreadyBeenSetted", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property ExpressionColon() As String
        Get
            Return ResourceManager.GetString("ExpressionColon", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property ExpressionEditor() As String
        Get
            Return ResourceManager.GetString("ExpressionEditor", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property ExpressionFilterColon() As String
        Get
            Return ResourceManager.GetString("ExpressionFilterColon", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property FactTable() As String
        Get
            Return ResourceManager.GetString("FactTable", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property FailedToFindPropertyParameterBetweenQuotesInObjectTypeParameterBetweenQuotesParameter() As String
        Get
            Return ResourceManager.GetString("FailedToFindPropertyParameterBetweenQuotesInObjectTypeParameterBetweenQuotesParamet" &
                    "er", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property FailedToGetSignInResponse() As String
        Get
            Return ResourceManager.GetString("FailedToGetSignInResponse", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property FailedToGetSignOutResponse() As String
        Get
            Return ResourceManager.GetString("FailedToGetSignOutResponse", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property FailedToImportData() As String
        Get
            Return ResourceManager.GetString("FailedToImportData", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property FailedToOpenSignInPage() As String
        Get
            Return ResourceManager.GetString("FailedToOpenSignInPage", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property FailedToOpenSignOutPage() As String
        Get
            Return ResourceManager.GetString("FailedToOpenSignOutPage", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property FailedToSetPropertyParameterBetweenQuotesParameter() As String
        Get
            Return ResourceManager.GetString("FailedToSetPropertyParameterBetweenQuotesParameter", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property FailtureHileLinkingColumnParameter() As String
        Get
            Return ResourceManager.GetString("FailtureHileLinkingColumnParameter", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property FieldLongitudeColon() As String
        Get
            Return ResourceManager.GetString("FieldLongitudeColon", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property FieldNameColon() As String
        Get
            Return ResourceManager.GetString("FieldNameColon", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property Fields() As String
        Get
            Return ResourceManager.GetString("Fields", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property FieldsColon() As String
        Get
            Return ResourceManager.GetString("FieldsColon", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property File() As String
        Get
            Return ResourceManager.GetString("File", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property FileNameToLoadNotSpecified() As String
        Get
            Return ResourceManager.GetString("FileNameToLoadNotSpecified", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property FileNotEqualParameterExceptionMessage() As String
        Get
            Return ResourceManager.GetString("FileNotEqualParameterExceptionMessage", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property FileNotExistsColon() As String
        Get
            Return ResourceManager.GetString("FileNotExistsColon", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property FileNotFoundOfColon() As String
        Get
            Return ResourceManager.GetString("FileNotFoundOfColon", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property FileNotFoundOrNotAccessibleExceptionMessage() As String
        Get
            Return ResourceManager.GetString("FileNotFoundOrNotAccessibleExceptionMessage", resourceCulture)
        End Get
    End Property
End Class
End Namespace
