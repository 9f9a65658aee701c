Namespace Language
    Partial Public Class Literals
        Inherits Object

        Public Shared ReadOnly Property ItemProperties() As String
            Get
                Return ResourceManager.GetString("ItemProperties", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ItemType() As String
            Get
                Return ResourceManager.GetString("ItemType", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ItExistsMoreThanOneCredentialForHostParameter() As String
            Get
                Return ResourceManager.GetString("ItExistsMoreThanOneCredentialForHostParameter", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ItHasNotBeenPossibleEstablishConnectionItWillBeTriedAgainInParameterS() As String
            Get
                Return ResourceManager.GetString("ItHasNotBeenPossibleEstablishConnectionItWillBeTriedAgainInParameterS", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ItIsAdvisableToKeepYourPasswordsInASafePlace() As String
            Get
                Return ResourceManager.GetString("ItIsAdvisableToKeepYourPasswordsInASafePlace", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ItIsAlmostDone() As String
            Get
                Return ResourceManager.GetString("ItIsAlmostDone", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ItIsHierarchicallyShownParenthesesInHierarchicalTableView() As String
            Get
                Return ResourceManager.GetString("ItIsHierarchicallyShownParenthesesInHierarchicalTableView", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ItIsNecessaryToSetThePathOfTheResource() As String
            Get
                Return ResourceManager.GetString("ItIsNecessaryToSetThePathOfTheResource", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ItIsNeededSpecifyWhereUnzip() As String
            Get
                Return ResourceManager.GetString("ItIsNeededSpecifyWhereUnzip", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ItIsNotAnEntityWithName() As String
            Get
                Return ResourceManager.GetString("ItIsNotAnEntityWithName", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ItIsNotPosibleToEditThisQuery() As String
            Get
                Return ResourceManager.GetString("ItIsNotPosibleToEditThisQuery", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ItIsNotPosibleToSortTheFilesOfThisDeploy() As String
            Get
                Return ResourceManager.GetString("ItIsNotPosibleToSortTheFilesOfThisDeploy", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ItIsNotPossibleRepresentDiagramOfThisTypeOfQuery() As String
            Get
                Return ResourceManager.GetString("ItIsNotPossibleRepresentDiagramOfThisTypeOfQuery", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ItIsNotPossibleToAutomaticallyRenameThisFileAnotherFileCalledParameterBetweenParenthesesAlreadyExists() As String
            Get
                Return ResourceManager.GetString("ItIsNotPossibleToAutomaticallyRenameThisFileAnotherFileCalledParameterBetweenParenthes" &
                        "esAlreadyExists", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ItIsNotPossibleToSaveTheFileParameterBetweenQuotesBecauseItContainsSyntaxErrorsCheckCodeAndTryItAgain() As String
            Get
                Return ResourceManager.GetString("ItIsNotPossibleToSaveTheFileParameterBetweenQuotesBecauseItContainsSyntaxErrorsCheckCo" &
                        "deAndTryItAgain", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ItIsRecommendedToIncludeThisFolderInAGitRepository() As String
            Get
                Return ResourceManager.GetString("ItIsRecommendedToIncludeThisFolderInAGitRepository", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ItIsTheConnectionToTheDestinationSQLServerDatabaseOfThisETLProjectParenthesesTypicallyADataWarehouse() As String
            Get
                Return ResourceManager.GetString("ItIsTheConnectionToTheDestinationSQLServerDatabaseOfThisETLProjectParenthesesTypically" &
                        "ADataWarehouse", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ItMustOnlyBeCalledIfTheNodeIsFile() As String
            Get
                Return ResourceManager.GetString("ItMustOnlyBeCalledIfTheNodeIsFile", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ItWasNotPossibleToObtainTheColumnListOfTableParameter() As String
            Get
                Return ResourceManager.GetString("ItWasNotPossibleToObtainTheColumnListOfTableParameter", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ItWasNotPossibleToObtainTheCoordinatesListForTheDimensionParameterBetweenQuotes() As String
            Get
                Return ResourceManager.GetString("ItWasNotPossibleToObtainTheCoordinatesListForTheDimensionParameterBetweenQuotes", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ItWasNotPossibleToObtainTheKeyListOfTableParameter() As String
            Get
                Return ResourceManager.GetString("ItWasNotPossibleToObtainTheKeyListOfTableParameter", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ItWasNotPossibleToObtainTheProcedureListFromDatabase() As String
            Get
                Return ResourceManager.GetString("ItWasNotPossibleToObtainTheProcedureListFromDatabase", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ItWasNotPossibleToObtainTheTableInformationOfParameter() As String
            Get
                Return ResourceManager.GetString("ItWasNotPossibleToObtainTheTableInformationOfParameter", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ItWasNotPossibleToObtainTheTableListFromDatabase() As String
            Get
                Return ResourceManager.GetString("ItWasNotPossibleToObtainTheTableListFromDatabase", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ItWasNotPossibleToObtainTheTableListOfTheSchemaParameter() As String
            Get
                Return ResourceManager.GetString("ItWasNotPossibleToObtainTheTableListOfTheSchemaParameter", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ItWasNotPossibleToOpenTheProjectColonParameter() As String
            Get
                Return ResourceManager.GetString("ItWasNotPossibleToOpenTheProjectColonParameter", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ItWasNotPossibleToUseThisCatalog() As String
            Get
                Return ResourceManager.GetString("ItWasNotPossibleToUseThisCatalog", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ItWasNotPossibleToValidateProductKey() As String
            Get
                Return ResourceManager.GetString("ItWasNotPossibleToValidateProductKey", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Japan() As String
            Get
                Return ResourceManager.GetString("Japan", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Job() As String
            Get
                Return ResourceManager.GetString("Job", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property JobColon() As String
            Get
                Return ResourceManager.GetString("JobColon", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property JobManager() As String
            Get
                Return ResourceManager.GetString("JobManager", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Jobs() As String
            Get
                Return ResourceManager.GetString("Jobs", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property JobSavedLocally() As String
            Get
                Return ResourceManager.GetString("JobSavedLocally", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property JobsColon() As String
            Get
                Return ResourceManager.GetString("JobsColon", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property JobsFolderColon() As String
            Get
                Return ResourceManager.GetString("JobsFolderColon", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property JoinBetweenTablesNotFound() As String
            Get
                Return ResourceManager.GetString("JoinBetweenTablesNotFound", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property JoinDateAndDurationOfVerificationParameters() As String
            Get
                Return ResourceManager.GetString("JoinDateAndDurationOfVerificationParameters", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property JoinProperties() As String
            Get
                Return ResourceManager.GetString("JoinProperties", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Joins() As String
            Get
                Return ResourceManager.GetString("Joins", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property JoinsColon() As String
            Get
                Return ResourceManager.GetString("JoinsColon", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property JpegImage() As String
            Get
                Return ResourceManager.GetString("JpegImage", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property JsonQuery() As String
            Get
                Return ResourceManager.GetString("JsonQuery", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Key() As String
            Get
                Return ResourceManager.GetString("Key", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property KeyAttributeColon() As String
            Get
                Return ResourceManager.GetString("KeyAttributeColon", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property KeyNameColon() As String
            Get
                Return ResourceManager.GetString("KeyNameColon", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property KeyNameColonParameter() As String
            Get
                Return ResourceManager.GetString("KeyNameColonParameter", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property KeywordsColon() As String
            Get
                Return ResourceManager.GetString("KeywordsColon", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property KindOfPaperColon() As String
            Get
                Return ResourceManager.GetString("KindOfPaperColon", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Language() As String
            Get
                Return ResourceManager.GetString("Language", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property LanguageColon() As String
            Get
                Return ResourceManager.GetString("LanguageColon", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Languages() As String
            Get
                Return ResourceManager.GetString("Languages", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property LanguageToGenerateColon() As String
            Get
                Return ResourceManager.GetString("LanguageToGenerateColon", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property LastEventColon() As String
            Get
                Return ResourceManager.GetString("LastEventColon", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property LastModification() As String
            Get
                Return ResourceManager.GetString("LastModification", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property LastUpdateColon() As String
            Get
                Return ResourceManager.GetString("LastUpdateColon", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property LastVerification() As String
            Get
                Return ResourceManager.GetString("LastVerification", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Latitude() As String
            Get
                Return ResourceManager.GetString("Latitude", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property LatitudeFieldColon() As String
            Get
                Return ResourceManager.GetString("LatitudeFieldColon", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property LaunchApplicationOnFinishWasNotReportedCorrectly() As String
            Get
                Return ResourceManager.GetString("LaunchApplicationOnFinishWasNotReportedCorrectly", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Left() As String
            Get
                Return ResourceManager.GetString("Left", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property LeftColon() As String
            Get
                Return ResourceManager.GetString("LeftColon", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Length() As String
            Get
                Return ResourceManager.GetString("Length", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property LessThan() As String
            Get
                Return ResourceManager.GetString("LessThan", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property LessThanOrEqualTo() As String
            Get
                Return ResourceManager.GetString("LessThanOrEqualTo", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property LicenceDeleted() As String
            Get
                Return ResourceManager.GetString("LicenceDeleted", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property LicenseInformation() As String
            Get
                Return ResourceManager.GetString("LicenseInformation", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property LicenseNumberColon() As String
            Get
                Return ResourceManager.GetString("LicenseNumberColon", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property LicenseNumberColonParameter() As String
            Get
                Return ResourceManager.GetString("LicenseNumberColonParameter", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property LikePattern() As String
            Get
                Return ResourceManager.GetString("LikePattern", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property LimitColon() As String
            Get
                Return ResourceManager.GetString("LimitColon", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property LimitNumberOfRows() As String
            Get
                Return ResourceManager.GetString("LimitNumberOfRows", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property LimitResult() As String
            Get
                Return ResourceManager.GetString("LimitResult", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property LimitResultsCountToColon() As String
            Get
                Return ResourceManager.GetString("LimitResultsCountToColon", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Line() As String
            Get
                Return ResourceManager.GetString("Line", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property LineParameterColumnParameter() As String
            Get
                Return ResourceManager.GetString("LineParameterColumnParameter", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Lines() As String
            Get
                Return ResourceManager.GetString("Lines", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ListOfValues() As String
            Get
                Return ResourceManager.GetString("ListOfValues", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ListOfValuesColon() As String
            Get
                Return ResourceManager.GetString("ListOfValuesColon", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ListOfValuesParameterBetweenParentheses() As String
            Get
                Return ResourceManager.GetString("ListOfValuesParameterBetweenParentheses", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ListPropertyHasNotBeenFound() As String
            Get
                Return ResourceManager.GetString("ListPropertyHasNotBeenFound", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Load() As String
            Get
                Return ResourceManager.GetString("Load", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property LoadedMainWindowParenthesesAfterParameterMs() As String
            Get
                Return ResourceManager.GetString("LoadedMainWindowParenthesesAfterParameterMs", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property LoadedSplashParenthesesAfterParameterMs() As String
            Get
                Return ResourceManager.GetString("LoadedSplashParenthesesAfterParameterMs", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Loading() As String
            Get
                Return ResourceManager.GetString("Loading", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property LoadOfParameterFilesStartsParenthesesParameterMb() As String
            Get
                Return ResourceManager.GetString("LoadOfParameterFilesStartsParenthesesParameterMb", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property LoadOfTableParameterBetweenQuotes() As String
            Get
                Return ResourceManager.GetString("LoadOfTableParameterBetweenQuotes", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Loads() As String
            Get
                Return ResourceManager.GetString("Loads", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property LocalAuthenticationColon() As String
            Get
                Return ResourceManager.GetString("LocalAuthenticationColon", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property LocalCatalog() As String
            Get
                Return ResourceManager.GetString("LocalCatalog", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property LocalCatalogs() As String
            Get
                Return ResourceManager.GetString("LocalCatalogs", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property LocalCube() As String
            Get
                Return ResourceManager.GetString("LocalCube", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property LocalCubesColon() As String
            Get
                Return ResourceManager.GetString("LocalCubesColon", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property LocalDocuments() As String
            Get
                Return ResourceManager.GetString("LocalDocuments", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property LocalFolder() As String
            Get
                Return ResourceManager.GetString("LocalFolder", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property LocalServerColon() As String
            Get
                Return ResourceManager.GetString("LocalServerColon", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property LocateInCatalog() As String
            Get
                Return ResourceManager.GetString("LocateInCatalog", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property LocateTableInDiagram() As String
            Get
                Return ResourceManager.GetString("LocateTableInDiagram", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Location() As String
            Get
                Return ResourceManager.GetString("Location", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property LocationColon() As String
            Get
                Return ResourceManager.GetString("LocationColon", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property LockQueryParenthesesPreventsAddingRemovingColumnsAndFilters() As String
            Get
                Return ResourceManager.GetString("LockQueryParenthesesPreventsAddingRemovingColumnsAndFilters", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property LockReport() As String
            Get
                Return ResourceManager.GetString("LockReport", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Log() As String
            Get
                Return ResourceManager.GetString("Log", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property LogDatabaseColon() As String
            Get
                Return ResourceManager.GetString("LogDatabaseColon", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property LogFullTrace() As String
            Get
                Return ResourceManager.GetString("LogFullTrace", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property LogInDatabase() As String
            Get
                Return ResourceManager.GetString("LogInDatabase", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property LogSavedOnParameter() As String
            Get
                Return ResourceManager.GetString("LogSavedOnParameter", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property LookForUpdates() As String
            Get
                Return ResourceManager.GetString("LookForUpdates", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property MagicLight() As String
            Get
                Return ResourceManager.GetString("MagicLight", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ManageAuthorizations() As String
            Get
                Return ResourceManager.GetString("ManageAuthorizations", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ManageBundled() As String
            Get
                Return ResourceManager.GetString("ManageBundled", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ManageEnvironments() As String
            Get
                Return ResourceManager.GetString("ManageEnvironments", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ManageFilters() As String
            Get
                Return ResourceManager.GetString("ManageFilters", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ManageFolderAuthorizations() As String
            Get
                Return ResourceManager.GetString("ManageFolderAuthorizations", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ManageReports() As String
            Get
                Return ResourceManager.GetString("ManageReports", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ManageServers() As String
            Get
                Return ResourceManager.GetString("ManageServers", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ManagingAuthorizationsForTheDirectoryColon() As String
            Get
                Return ResourceManager.GetString("ManagingAuthorizationsForTheDirectoryColon", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property MandatorySelectionParenthesesPreventsDependantPanelsFromBeingExecutedUnlessThereIsAnyFieldSelected() As String
            Get
                Return ResourceManager.GetString("MandatorySelectionParenthesesPreventsDependantPanelsFromBeingExecutedUnlessThereIsAnyF" &
                        "ieldSelected", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ManualEntry() As String
            Get
                Return ResourceManager.GetString("ManualEntry", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ManualUpdate() As String
            Get
                Return ResourceManager.GetString("ManualUpdate", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Map() As String
            Get
                Return ResourceManager.GetString("Map", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property MapAttributeColon() As String
            Get
                Return ResourceManager.GetString("MapAttributeColon", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property MapsRequireOneGeographicDimension() As String
            Get
                Return ResourceManager.GetString("MapsRequireOneGeographicDimension", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property MapUpperCase() As String
            Get
                Return ResourceManager.GetString("MapUpperCase", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Margin() As String
            Get
                Return ResourceManager.GetString("Margin", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Margins() As String
            Get
                Return ResourceManager.GetString("Margins", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Maximize() As String
            Get
                Return ResourceManager.GetString("Maximize", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Maximum() As String
            Get
                Return ResourceManager.GetString("Maximum", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property MaximumValueColon() As String
            Get
                Return ResourceManager.GetString("MaximumValueColon", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Menu() As String
            Get
                Return ResourceManager.GetString("Menu", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property MergeCells() As String
            Get
                Return ResourceManager.GetString("MergeCells", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Message() As String
            Get
                Return ResourceManager.GetString("Message", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property MessageOutputNotSet() As String
            Get
                Return ResourceManager.GetString("MessageOutputNotSet", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Messages() As String
            Get
                Return ResourceManager.GetString("Messages", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Mexico() As String
            Get
                Return ResourceManager.GetString("Mexico", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Minimize() As String
            Get
                Return ResourceManager.GetString("Minimize", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Minimum() As String
            Get
                Return ResourceManager.GetString("Minimum", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property MinimumValueColon() As String
            Get
                Return ResourceManager.GetString("MinimumValueColon", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property MinimumVersionSupportedColon() As String
            Get
                Return ResourceManager.GetString("MinimumVersionSupportedColon", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Modify() As String
            Get
                Return ResourceManager.GetString("Modify", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Month() As String
            Get
                Return ResourceManager.GetString("Month", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property MonthFieldColon() As String
            Get
                Return ResourceManager.GetString("MonthFieldColon", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property MonthOfParameter() As String
            Get
                Return ResourceManager.GetString("MonthOfParameter", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Morocco() As String
            Get
                Return ResourceManager.GetString("Morocco", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property MultipleMethodsWithSameAttributeExceptionMessage() As String
            Get
                Return ResourceManager.GetString("MultipleMethodsWithSameAttributeExceptionMessage", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property MultipleSelection() As String
            Get
                Return ResourceManager.GetString("MultipleSelection", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Multivalue() As String
            Get
                Return ResourceManager.GetString("Multivalue", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Name() As String
            Get
                Return ResourceManager.GetString("Name", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property NameColon() As String
            Get
                Return ResourceManager.GetString("NameColon", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property NameOfSourceDatabaseNotSpecified() As String
            Get
                Return ResourceManager.GetString("NameOfSourceDatabaseNotSpecified", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property NavigateBackwards() As String
            Get
                Return ResourceManager.GetString("NavigateBackwards", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property NavigateForward() As String
            Get
                Return ResourceManager.GetString("NavigateForward", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property NestedDonuts() As String
            Get
                Return ResourceManager.GetString("NestedDonuts", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Netherlands() As String
            Get
                Return ResourceManager.GetString("Netherlands", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property NetworkConfiguration() As String
            Get
                Return ResourceManager.GetString("NetworkConfiguration", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property NetworkCredential() As String
            Get
                Return ResourceManager.GetString("NetworkCredential", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property NetworkCredentials() As String
            Get
                Return ResourceManager.GetString("NetworkCredentials", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property NewAction() As String
            Get
                Return ResourceManager.GetString("NewAction", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property NewAlias() As String
            Get
                Return ResourceManager.GetString("NewAlias", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property NewBinding() As String
            Get
                Return ResourceManager.GetString("NewBinding", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property NewBusinessItem() As String
            Get
                Return ResourceManager.GetString("NewBusinessItem", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property NewCalculatedColumn() As String
            Get
                Return ResourceManager.GetString("NewCalculatedColumn", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property NewCalculatedItem() As String
            Get
                Return ResourceManager.GetString("NewCalculatedItem", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property NewCatalog() As String
            Get
                Return ResourceManager.GetString("NewCatalog", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property NewComputerConnection() As String
            Get
                Return ResourceManager.GetString("NewComputerConnection", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property NewConnection() As String
            Get
                Return ResourceManager.GetString("NewConnection", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property NewCube() As String
            Get
                Return ResourceManager.GetString("NewCube", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property NewCustomAction() As String
            Get
                Return ResourceManager.GetString("NewCustomAction", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property NewDocument() As String
            Get
                Return ResourceManager.GetString("NewDocument", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property NewEnvironment() As String
            Get
                Return ResourceManager.GetString("NewEnvironment", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property NewEtlProject() As String
            Get
                Return ResourceManager.GetString("NewEtlProject", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property NewField() As String
            Get
                Return ResourceManager.GetString("NewField", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property NewFilter() As String
            Get
                Return ResourceManager.GetString("NewFilter", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property NewFolder() As String
            Get
                Return ResourceManager.GetString("NewFolder", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property NewFunction() As String
            Get
                Return ResourceManager.GetString("NewFunction", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property NewGroup() As String
            Get
                Return ResourceManager.GetString("NewGroup", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property NewItem() As String
            Get
                Return ResourceManager.GetString("NewItem", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property NewJob() As String
            Get
                Return ResourceManager.GetString("NewJob", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property NewParameter() As String
            Get
                Return ResourceManager.GetString("NewParameter", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property NewProcedure() As String
            Get
                Return ResourceManager.GetString("NewProcedure", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property NewProject() As String
            Get
                Return ResourceManager.GetString("NewProject", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property NewQuery() As String
            Get
                Return ResourceManager.GetString("NewQuery", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property NewReport() As String
            Get
                Return ResourceManager.GetString("NewReport", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property NewResource() As String
            Get
                Return ResourceManager.GetString("NewResource", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property NewSheet() As String
            Get
                Return ResourceManager.GetString("NewSheet", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property NewSnowflake() As String
            Get
                Return ResourceManager.GetString("NewSnowflake", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property NewTable() As String
            Get
                Return ResourceManager.GetString("NewTable", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property NewUser() As String
            Get
                Return ResourceManager.GetString("NewUser", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property NewView() As String
            Get
                Return ResourceManager.GetString("NewView", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Nicaragua() As String
            Get
                Return ResourceManager.GetString("Nicaragua", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property No() As String
            Get
                Return ResourceManager.GetString("No", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property NoActionHasBeenImplementedForNodeOfTypeParameterBetweenQuotes() As String
            Get
                Return ResourceManager.GetString("NoActionHasBeenImplementedForNodeOfTypeParameterBetweenQuotes", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property NoBackupFoundInIndicatedLocationParameterBetweenParentheses() As String
            Get
                Return ResourceManager.GetString("NoBackupFoundInIndicatedLocationParameterBetweenParentheses", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property NoBindingFoundOnParameter() As String
            Get
                Return ResourceManager.GetString("NoBindingFoundOnParameter", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property NoCatalogFoundOnTheSpecifiedRoute() As String
            Get
                Return ResourceManager.GetString("NoCatalogFoundOnTheSpecifiedRoute", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property NoCatalogOrReportWithGuidParameterBetweenQuotesHasBeenFound() As String
            Get
                Return ResourceManager.GetString("NoCatalogOrReportWithGuidParameterBetweenQuotesHasBeenFound", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property NoChangesDetected() As String
            Get
                Return ResourceManager.GetString("NoChangesDetected", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property NoEntityFoundWithNameParameterBetweenQuotes() As String
            Get
                Return ResourceManager.GetString("NoEntityFoundWithNameParameterBetweenQuotes", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property None() As String
            Get
                Return ResourceManager.GetString("None", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property NoObjectInCatalogUsesTheParameterParameterBetweenQuotes() As String
            Get
                Return ResourceManager.GetString("NoObjectInCatalogUsesTheParameterParameterBetweenQuotes", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property NoProjectExistsInTheSelectedPathAskCreateItNow() As String
            Get
                Return ResourceManager.GetString("NoProjectExistsInTheSelectedPathAskCreateItNow", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Norse() As String
            Get
                Return ResourceManager.GetString("Norse", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property NoRulesFoundForThisUser() As String
            Get
                Return ResourceManager.GetString("NoRulesFoundForThisUser", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Norway() As String
            Get
                Return ResourceManager.GetString("Norway", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property NoServersHaveBeenRegistered() As String
            Get
                Return ResourceManager.GetString("NoServersHaveBeenRegistered", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property NoTableNamedParameterBetweenQuotesHasBeenFoundInTheDatabase() As String
            Get
                Return ResourceManager.GetString("NoTableNamedParameterBetweenQuotesHasBeenFoundInTheDatabase", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property NotAGitRepositoryColonParameter() As String
            Get
                Return ResourceManager.GetString("NotAGitRepositoryColonParameter", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property NotAllowedValueInParameter() As String
            Get
                Return ResourceManager.GetString("NotAllowedValueInParameter", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property NotANugetPackageParameterBetweenParentheses() As String
            Get
                Return ResourceManager.GetString("NotANugetPackageParameterBetweenParentheses", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property NotAvailable() As String
            Get
                Return ResourceManager.GetString("NotAvailable", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property NotContains() As String
            Get
                Return ResourceManager.GetString("NotContains", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property NotCreated() As String
            Get
                Return ResourceManager.GetString("NotCreated", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property NotDetected() As String
            Get
                Return ResourceManager.GetString("NotDetected", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property NotEndsWith() As String
            Get
                Return ResourceManager.GetString("NotEndsWith", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property NotExistsColonParameter() As String
            Get
                Return ResourceManager.GetString("NotExistsColonParameter", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property NotImplementedFormat() As String
            Get
                Return ResourceManager.GetString("NotImplementedFormat", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property NotImplementedPanelType() As String
            Get
                Return ResourceManager.GetString("NotImplementedPanelType", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property NotKnownNamespaceParameterBetweenQuotes() As String
            Get
                Return ResourceManager.GetString("NotKnownNamespaceParameterBetweenQuotes", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property NotLikePattern() As String
            Get
                Return ResourceManager.GetString("NotLikePattern", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property NotStartsWith() As String
            Get
                Return ResourceManager.GetString("NotStartsWith", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property NotSupportedResponseParameterBetweenParentheses() As String
            Get
                Return ResourceManager.GetString("NotSupportedResponseParameterBetweenParentheses", resourceCulture)
            End Get
        End Property
    End Class
End Namespace
