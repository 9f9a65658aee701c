Namespace Language
Partial Public Class Literals

    Public Shared ReadOnly Property SnowflakesColon() As String
        Get
            Return ResourceManager.GetString("SnowflakesColon", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property SomeBusinessItemIsNotValidUseFunctionalityVerifyBusinessItemsToLearnMoreDetails() As String
        Get
            Return ResourceManager.GetString("SomeBusinessItemIsNotValidUseFunctionalityVerifyBusinessItemsToLearnMoreDetails", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property SomeEntityUsesANameThatIsAlreadyInUse() As String
        Get
            Return ResourceManager.GetString("SomeEntityUsesANameThatIsAlreadyInUse", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property SomeJoinHasVerificationProblems() As String
        Get
            Return ResourceManager.GetString("SomeJoinHasVerificationProblems", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property SomeNestedObjectContainsErrors() As String
        Get
            Return ResourceManager.GetString("SomeNestedObjectContainsErrors", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property SomethingIsNotRightParameterBetweenParentheses() As String
        Get
            Return ResourceManager.GetString("SomethingIsNotRightParameterBetweenParentheses", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property Sort() As String
        Get
            Return ResourceManager.GetString("Sort", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property SortBy() As String
        Get
            Return ResourceManager.GetString("SortBy", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property SortFieldsColon() As String
        Get
            Return ResourceManager.GetString("SortFieldsColon", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property SortingFieldColon() As String
        Get
            Return ResourceManager.GetString("SortingFieldColon", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property SortListOfValuesByFieldColon() As String
        Get
            Return ResourceManager.GetString("SortListOfValuesByFieldColon", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property SortModeColon() As String
        Get
            Return ResourceManager.GetString("SortModeColon", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property SortResult() As String
        Get
            Return ResourceManager.GetString("SortResult", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property SourceCatalogOfCubeNotSet() As String
        Get
            Return ResourceManager.GetString("SourceCatalogOfCubeNotSet", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property SourceDirectoryNotSpecified() As String
        Get
            Return ResourceManager.GetString("SourceDirectoryNotSpecified", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property Sources() As String
        Get
            Return ResourceManager.GetString("Sources", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property SourceTableColonParameter() As String
        Get
            Return ResourceManager.GetString("SourceTableColonParameter", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property SourceTableNameColon() As String
        Get
            Return ResourceManager.GetString("SourceTableNameColon", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property SouthAfrica() As String
        Get
            Return ResourceManager.GetString("SouthAfrica", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property Spain() As String
        Get
            Return ResourceManager.GetString("Spain", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property Spanish() As String
        Get
            Return ResourceManager.GetString("Spanish", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property SplashCreated() As String
        Get
            Return ResourceManager.GetString("SplashCreated", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property SplashScreenClosedParenthesesAfterParameterMs() As String
        Get
            Return ResourceManager.GetString("SplashScreenClosedParenthesesAfterParameterMs", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property Spline() As String
        Get
            Return ResourceManager.GetString("Spline", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property SplineArea() As String
        Get
            Return ResourceManager.GetString("SplineArea", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property SplineAreas() As String
        Get
            Return ResourceManager.GetString("SplineAreas", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property Splines() As String
        Get
            Return ResourceManager.GetString("Splines", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property SqlAuthentication() As String
        Get
            Return ResourceManager.GetString("SqlAuthentication", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property SqlDialectColon() As String
        Get
            Return ResourceManager.GetString("SqlDialectColon", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property SqlEditor() As String
        Get
            Return ResourceManager.GetString("SqlEditor", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property SqlFiles() As String
        Get
            Return ResourceManager.GetString("SqlFiles", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property SqlHistory() As String
        Get
            Return ResourceManager.GetString("SqlHistory", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property SqlQueryEditor() As String
        Get
            Return ResourceManager.GetString("SqlQueryEditor", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property SqlSentence() As String
        Get
            Return ResourceManager.GetString("SqlSentence", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property SqlServer() As String
        Get
            Return ResourceManager.GetString("SqlServer", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property SqlServerColonParameterParameterBetweenParentheses() As String
        Get
            Return ResourceManager.GetString("SqlServerColonParameterParameterBetweenParentheses", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property StackedAreas() As String
        Get
            Return ResourceManager.GetString("StackedAreas", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property StackedBars() As String
        Get
            Return ResourceManager.GetString("StackedBars", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property Start() As String
        Get
            Return ResourceManager.GetString("Start", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property StartAndEnd() As String
        Get
            Return ResourceManager.GetString("StartAndEnd", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property StartSydadexExcelWhenOpeningMicrosoftExcel() As String
        Get
            Return ResourceManager.GetString("StartSydadexExcelWhenOpeningMicrosoftExcel", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property StartDate() As String
        Get
            Return ResourceManager.GetString("StartDate", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property StartDateColon() As String
        Get
            Return ResourceManager.GetString("StartDateColon", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property StartDocumentColon() As String
        Get
            Return ResourceManager.GetString("StartDocumentColon", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property StartProcess() As String
        Get
            Return ResourceManager.GetString("StartProcess", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property StartsParallelExecutionOfNumberSignBulks() As String
        Get
            Return ResourceManager.GetString("StartsParallelExecutionOfNumberSignBulks", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property StartsWith() As String
        Get
            Return ResourceManager.GetString("StartsWith", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property StartTimeColon() As String
        Get
            Return ResourceManager.GetString("StartTimeColon", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property Startup() As String
        Get
            Return ResourceManager.GetString("Startup", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property StatementGeneratedOnTheServer() As String
        Get
            Return ResourceManager.GetString("StatementGeneratedOnTheServer", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property Statistics() As String
        Get
            Return ResourceManager.GetString("Statistics", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property StatisticsOfTheResult() As String
        Get
            Return ResourceManager.GetString("StatisticsOfTheResult", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property Status() As String
        Get
            Return ResourceManager.GetString("Status", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property StepArea() As String
        Get
            Return ResourceManager.GetString("StepArea", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property StepAreas() As String
        Get
            Return ResourceManager.GetString("StepAreas", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property StepLine() As String
        Get
            Return ResourceManager.GetString("StepLine", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property StepLines() As String
        Get
            Return ResourceManager.GetString("StepLines", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property Stock() As String
        Get
            Return ResourceManager.GetString("Stock", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property StockChartsNeedOneDimensionAndThreeOrFourIndicators() As String
        Get
            Return ResourceManager.GetString("StockChartsNeedOneDimensionAndThreeOrFourIndicators", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property Strategy() As String
        Get
            Return ResourceManager.GetString("Strategy", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property Style() As String
        Get
            Return ResourceManager.GetString("Style", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property StyleColon() As String
        Get
            Return ResourceManager.GetString("StyleColon", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property SubjectColon() As String
        Get
            Return ResourceManager.GetString("SubjectColon", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property Subquery() As String
        Get
            Return ResourceManager.GetString("Subquery", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property Substitutions() As String
        Get
            Return ResourceManager.GetString("Substitutions", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property Sum() As String
        Get
            Return ResourceManager.GetString("Sum", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property SummaryColon() As String
        Get
            Return ResourceManager.GetString("SummaryColon", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property Support() As String
        Get
            Return ResourceManager.GetString("Support", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property SupportCommunity() As String
        Get
            Return ResourceManager.GetString("SupportCommunity", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property SupportsNullsColonParameter() As String
        Get
            Return ResourceManager.GetString("SupportsNullsColonParameter", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property Sweden() As String
        Get
            Return ResourceManager.GetString("Sweden", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property Switzerland() As String
        Get
            Return ResourceManager.GetString("Switzerland", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property SyntaxCorrect() As String
        Get
            Return ResourceManager.GetString("SyntaxCorrect", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property SystemInformation() As String
        Get
            Return ResourceManager.GetString("SystemInformation", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property SystemLanguage() As String
        Get
            Return ResourceManager.GetString("SystemLanguage", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property Table() As String
        Get
            Return ResourceManager.GetString("Table", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property TableColon() As String
        Get
            Return ResourceManager.GetString("TableColon", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property TableColonParameterDotParameter() As String
        Get
            Return ResourceManager.GetString("TableColonParameterDotParameter", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property TableContentIsNotTableColumnExceptionMessage() As String
        Get
            Return ResourceManager.GetString("TableContentIsNotTableColumnExceptionMessage", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property TableFieldsColon() As String
        Get
            Return ResourceManager.GetString("TableFieldsColon", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property TableNameParenthesesIncludingTheSchemaColon() As String
        Get
            Return ResourceManager.GetString("TableNameParenthesesIncludingTheSchemaColon", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property TableNotFoundInDatabase() As String
        Get
            Return ResourceManager.GetString("TableNotFoundInDatabase", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property TableOfContents() As String
        Get
            Return ResourceManager.GetString("TableOfContents", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property TableOneParenthesesDetailTable() As String
        Get
            Return ResourceManager.GetString("TableOneParenthesesDetailTable", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property TableParameterNotFoundInTheCatalog() As String
        Get
            Return ResourceManager.GetString("TableParameterNotFoundInTheCatalog", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property TableProperties() As String
        Get
            Return ResourceManager.GetString("TableProperties", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property TableRowContentIsNotTableColumnExceptionMessage() As String
        Get
            Return ResourceManager.GetString("TableRowContentIsNotTableColumnExceptionMessage", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property Tables() As String
        Get
            Return ResourceManager.GetString("Tables", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property TablesBetweenQuotesPropertyMustBeDefined() As String
        Get
            Return ResourceManager.GetString("TablesBetweenQuotesPropertyMustBeDefined", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property TablesColon() As String
        Get
            Return ResourceManager.GetString("TablesColon", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property TablesSizes() As String
        Get
            Return ResourceManager.GetString("TablesSizes", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property TablesStructuresNotSupported() As String
        Get
            Return ResourceManager.GetString("TablesStructuresNotSupported", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property TablesToLoadNotSpecified() As String
        Get
            Return ResourceManager.GetString("TablesToLoadNotSpecified", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property TableStructureIsUnknown() As String
        Get
            Return ResourceManager.GetString("TableStructureIsUnknown", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property TableTwoParenthesesDimensionTable() As String
        Get
            Return ResourceManager.GetString("TableTwoParenthesesDimensionTable", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property TableValues() As String
        Get
            Return ResourceManager.GetString("TableValues", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property TargetSchemaNotSpecified() As String
        Get
            Return ResourceManager.GetString("TargetSchemaNotSpecified", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property TaskManager() As String
        Get
            Return ResourceManager.GetString("TaskManager", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property TaskScheduler() As String
        Get
            Return ResourceManager.GetString("TaskScheduler", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property TemporaryParameter() As String
        Get
            Return ResourceManager.GetString("TemporaryParameter", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property TestCatalog() As String
        Get
            Return ResourceManager.GetString("TestCatalog", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property TestConnectionUnassignedDataSourceMessage() As String
        Get
            Return ResourceManager.GetString("TestConnectionUnassignedDataSourceMessage", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property TestEmail() As String
        Get
            Return ResourceManager.GetString("TestEmail", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property TestingEmail() As String
        Get
            Return ResourceManager.GetString("TestingEmail", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property TestsResults() As String
        Get
            Return ResourceManager.GetString("TestsResults", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property TestsSmtpAccountWrongCredentialsMessage() As String
        Get
            Return ResourceManager.GetString("TestsSmtpAccountWrongCredentialsMessage", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property TestText() As String
        Get
            Return ResourceManager.GetString("TestText", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property Text() As String
        Get
            Return ResourceManager.GetString("Text", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property TextColon() As String
        Get
            Return ResourceManager.GetString("TextColon", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property TextFile() As String
        Get
            Return ResourceManager.GetString("TextFile", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property TextWithoutFormat() As String
        Get
            Return ResourceManager.GetString("TextWithoutFormat", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property That() As String
        Get
            Return ResourceManager.GetString("That", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property ThatNot() As String
        Get
            Return ResourceManager.GetString("ThatNot", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property TheActionIsNotOfTypeParameterBetweenQuotes() As String
        Get
            Return ResourceManager.GetString("TheActionIsNotOfTypeParameterBetweenQuotes", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property TheApplicationIsUpdated() As String
        Get
            Return ResourceManager.GetString("TheApplicationIsUpdated", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property TheApplicationWillBeRestarted() As String
        Get
            Return ResourceManager.GetString("TheApplicationWillBeRestarted", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property TheAssemblyNameCannotContainSpacesNorDots() As String
        Get
            Return ResourceManager.GetString("TheAssemblyNameCannotContainSpacesNorDots", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property TheAssemblyNameMustNotContainSpacesOrDots() As String
        Get
            Return ResourceManager.GetString("TheAssemblyNameMustNotContainSpacesOrDots", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property TheAttributeToLinkParameterWithTheMapHasNotBeenSpecifiedInTheCatalog() As String
        Get
            Return ResourceManager.GetString("TheAttributeToLinkParameterWithTheMapHasNotBeenSpecifiedInTheCatalog", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property TheBackupHasBeenCompressedColonParameter() As String
        Get
            Return ResourceManager.GetString("TheBackupHasBeenCompressedColonParameter", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property TheBackUpHasBeenCreatedColonParameter() As String
        Get
            Return ResourceManager.GetString("TheBackUpHasBeenCreatedColonParameter", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property TheBlankProjectIncludesTheCreationOfTheTimeTableAndTheAuditTable() As String
        Get
            Return ResourceManager.GetString("TheBlankProjectIncludesTheCreationOfTheTimeTableAndTheAuditTable", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property TheBusinessItemLowerCase() As String
        Get
            Return ResourceManager.GetString("TheBusinessItemLowerCase", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property TheBusinessItemNameParameterBetweenQuotesIsNotValid() As String
        Get
            Return ResourceManager.GetString("TheBusinessItemNameParameterBetweenQuotesIsNotValid", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property TheBusinessItemParameterBetweenQuotesHasARepeatedGuid() As String
        Get
            Return ResourceManager.GetString("TheBusinessItemParameterBetweenQuotesHasARepeatedGuid", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property TheBusinessItemParameterBetweenQuotesIsNotDocumented() As String
        Get
            Return ResourceManager.GetString("TheBusinessItemParameterBetweenQuotesIsNotDocumented", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property TheBusinessItemsHaveBeenCheckedSuccessfully() As String
        Get
            Return ResourceManager.GetString("TheBusinessItemsHaveBeenCheckedSuccessfully", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property TheBusinessItemYouSelectWillBeUsedInExistingReportsInsteadOfParameter() As String
        Get
            Return ResourceManager.GetString("TheBusinessItemYouSelectWillBeUsedInExistingReportsInsteadOfParameter", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property TheCalendarNeedsADateDimension() As String
        Get
            Return ResourceManager.GetString("TheCalendarNeedsADateDimension", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property TheCalendarRequiresAnyDataToShowInAdditionToTheDate() As String
        Get
            Return ResourceManager.GetString("TheCalendarRequiresAnyDataToShowInAdditionToTheDate", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property TheCatalogParameterAndTheReportParameterHaveTheSameGuid() As String
        Get
            Return ResourceManager.GetString("TheCatalogParameterAndTheReportParameterHaveTheSameGuid", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property TheCatalogParameterBetweenParenthesesIsBadDefined() As String
        Get
            Return ResourceManager.GetString("TheCatalogParameterBetweenParenthesesIsBadDefined", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property TheCatalogPathCannotBeLeftBlank() As String
        Get
            Return ResourceManager.GetString("TheCatalogPathCannotBeLeftBlank", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property TheCatalogToUseHasNotBeenSpecified() As String
        Get
            Return ResourceManager.GetString("TheCatalogToUseHasNotBeenSpecified", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property TheClientApiCodeFileExtensionParameterBetweenParenthesesQuotesDoesNotCorrespondToTheSelectedLanguageParameter() As String
        Get
            Return ResourceManager.GetString("TheClientApiCodeFileExtensionParameterBetweenParenthesesQuotesDoesNotCorrespondToTheSelectedLanguageParameter", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property TheCodeForTheClientSideHasBeenGeneratedInParameterBetweenQuotes() As String
        Get
            Return ResourceManager.GetString("TheCodeForTheClientSideHasBeenGeneratedInParameterBetweenQuotes", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property TheColumnNameCannotBeginWithArroba() As String
        Get
            Return ResourceManager.GetString("TheColumnNameCannotBeginWithArroba", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property TheColumnParameterBetweenQuotesHasChangedColonParameter() As String
        Get
            Return ResourceManager.GetString("TheColumnParameterBetweenQuotesHasChangedColonParameter", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property TheColumnParameterBetweenQuotesNoLongerExists() As String
        Get
            Return ResourceManager.GetString("TheColumnParameterBetweenQuotesNoLongerExists", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property TheColumnParameterIsNotFoundTheQuery() As String
        Get
            Return ResourceManager.GetString("TheColumnParameterIsNotFoundTheQuery", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property TheColumnsAreNotCompletelyInSynchronized() As String
        Get
            Return ResourceManager.GetString("TheColumnsAreNotCompletelyInSynchronized", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property TheComponentParameterBetweenQuotesNotHaveTheCorrectStructure() As String
        Get
            Return ResourceManager.GetString("TheComponentParameterBetweenQuotesNotHaveTheCorrectStructure", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property TheCompressedFileParameterBetweenQuotesContainsMoreThanOneFile() As String
        Get
            Return ResourceManager.GetString("TheCompressedFileParameterBetweenQuotesContainsMoreThanOneFile", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property TheConnectionIsNotDefined() As String
        Get
            Return ResourceManager.GetString("TheConnectionIsNotDefined", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property TheConnectionParameterBetweenQuotesToAccessTheDatabaseDoesNotExistsAskWantCreateItNow() As String
        Get
            Return ResourceManager.GetString("TheConnectionParameterBetweenQuotesToAccessTheDatabaseDoesNotExistsAskWantCreateItNow", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property TheConnectionToSydadexServerHasBeenEstablishedSuccessfully() As String
        Get
            Return ResourceManager.GetString("TheConnectionToSydadexServerHasBeenEstablishedSuccessfully", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property TheConnectionToTheLogDatabaseHasNotBeenConfigured() As String
        Get
            Return ResourceManager.GetString("TheConnectionToTheLogDatabaseHasNotBeenConfigured", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property TheConnectionToTheServerHasFailed() As String
        Get
            Return ResourceManager.GetString("TheConnectionToTheServerHasFailed", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property TheContentOfTheFileIsNotACatalog() As String
        Get
            Return ResourceManager.GetString("TheContentOfTheFileIsNotACatalog", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property TheContentSeedHasNotBeenCreated() As String
        Get
            Return ResourceManager.GetString("TheContentSeedHasNotBeenCreated", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property TheCredentialsAreCorrectTheUserAssociatedToThisAccountIsColonParameter() As String
        Get
            Return ResourceManager.GetString("TheCredentialsAreCorrectTheUserAssociatedToThisAccountIsColonParameter", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property TheCredentialsAreNotCorrectColonParameter() As String
        Get
            Return ResourceManager.GetString("TheCredentialsAreNotCorrectColonParameter", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property TheSydadexExcelKeyDoesNotExistsInWindowsRegistry() As String
        Get
            Return ResourceManager.GetString("TheSydadexExcelKeyDoesNotExistsInWindowsRegistry", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property TheSydadexExcelRegistryKeyExists() As String
        Get
            Return ResourceManager.GetString("TheSydadexExcelRegistryKeyExists", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property TheCubeElementLowerCase() As String
        Get
            Return ResourceManager.GetString("TheCubeElementLowerCase", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property TheCubeHasBeenGeneratedCorrectly() As String
        Get
            Return ResourceManager.GetString("TheCubeHasBeenGeneratedCorrectly", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property TheCurrentDiagramIsAlreadyUsingTheTableParameterBetweenQuotesAskWantChooseNewAliasForTableParameterBetweenQuotes() As String
        Get
            Return ResourceManager.GetString("TheCurrentDiagramIsAlreadyUsingTheTableParameterBetweenQuotesAskWantChooseNewAliasForTableP" &
        "arameterBetweenQuotes", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property TheCurrentFieldsDoNotMatchThoseInTheDatabaseAskWantReloadThem() As String
        Get
            Return ResourceManager.GetString("TheCurrentFieldsDoNotMatchThoseInTheDatabaseAskWantReloadThem", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property TheDatabaseHasBeenDeletedSuccessfully() As String
        Get
            Return ResourceManager.GetString("TheDatabaseHasBeenDeletedSuccessfully", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property TheDatabaseParameterIsGoingToBeDeletedWithAllItsContentAskAreSureWantContinue() As String
        Get
            Return ResourceManager.GetString("TheDatabaseParameterIsGoingToBeDeletedWithAllItsContentAskAreSureWantContinue", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property TheDatabaseWasCreatedAndConnectionHasBeenEstablishedCorrectly() As String
        Get
            Return ResourceManager.GetString("TheDatabaseWasCreatedAndConnectionHasBeenEstablishedCorrectly", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property TheDatabaseWillThenBeUpdated() As String
        Get
            Return ResourceManager.GetString("TheDatabaseWillThenBeUpdated", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property TheDataOfTheDimensionParameterAreNotDates() As String
        Get
            Return ResourceManager.GetString("TheDataOfTheDimensionParameterAreNotDates", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property TheDatePickerCanOnlyBeRepresentedWithADateDimensionAndAnIndicator() As String
        Get
            Return ResourceManager.GetString("TheDatePickerCanOnlyBeRepresentedWithADateDimensionAndAnIndicator", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property TheDefaultValueIsBadlyDefined() As String
        Get
            Return ResourceManager.GetString("TheDefaultValueIsBadlyDefined", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property TheDefinitionContainsSyntaxError() As String
        Get
            Return ResourceManager.GetString("TheDefinitionContainsSyntaxError", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property TheDefinitionOfTheBusinessItemParameterBetweenQuotesContainsErrors() As String
        Get
            Return ResourceManager.GetString("TheDefinitionOfTheBusinessItemParameterBetweenQuotesContainsErrors", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property TheDemoProjectIncludesTheCodeToCreateAndLoadASmallBusinessDatamartFromAnAdventureWorksDatabaseAvailableInTheCloud() As String
        Get
            Return ResourceManager.GetString("TheDemoProjectIncludesTheCodeToCreateAndLoadASmallBusinessDatamartFromAnAdventureWorksDat" &
        "abaseAvailableInTheCloud", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property TheDestinationFileOutputMustBeDefined() As String
        Get
            Return ResourceManager.GetString("TheDestinationFileOutputMustBeDefined", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property TheDirectoryDoesNotExistsParameterBetweenParentheses() As String
        Get
            Return ResourceManager.GetString("TheDirectoryDoesNotExistsParameterBetweenParentheses", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property TheDocumentationUrlDoesNotHaveValidFormat() As String
        Get
            Return ResourceManager.GetString("TheDocumentationUrlDoesNotHaveValidFormat", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property TheEmailMustBeSpecified() As String
        Get
            Return ResourceManager.GetString("TheEmailMustBeSpecified", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property TheEndpointParameterDoesNotSupportThisMethod() As String
        Get
            Return ResourceManager.GetString("TheEndpointParameterDoesNotSupportThisMethod", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property TheEnvironmentFileDoesNotExists() As String
        Get
            Return ResourceManager.GetString("TheEnvironmentFileDoesNotExists", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property TheEulaParenthesesEndUserLicenseAgreementFileDoesNotExistsOrHasNotBeenDefined() As String
        Get
            Return ResourceManager.GetString("TheEulaParenthesesEndUserLicenseAgreementFileDoesNotExistsOrHasNotBeenDefined", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property TheExpressionIsNotAFilter() As String
        Get
            Return ResourceManager.GetString("TheExpressionIsNotAFilter", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property TheExpressionIsNotCorrect() As String
        Get
            Return ResourceManager.GetString("TheExpressionIsNotCorrect", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property TheExpressionMustBeAFilter() As String
        Get
            Return ResourceManager.GetString("TheExpressionMustBeAFilter", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property TheExpressionMustBeAParameter() As String
        Get
            Return ResourceManager.GetString("TheExpressionMustBeAParameter", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property TheExpressionMustBeAQuery() As String
        Get
            Return ResourceManager.GetString("TheExpressionMustBeAQuery", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property TheExpressionMustBeSpecified() As String
        Get
            Return ResourceManager.GetString("TheExpressionMustBeSpecified", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property TheFieldParameterDoesNotExistInTheDatabase() As String
        Get
            Return ResourceManager.GetString("TheFieldParameterDoesNotExistInTheDatabase", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property TheFieldUsedByTheBusinessItemParameterBetweenQuotesIsNotImported() As String
        Get
            Return ResourceManager.GetString("TheFieldUsedByTheBusinessItemParameterBetweenQuotesIsNotImported", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property TheFieldWithTheMapIdHasNotBeenConfigured() As String
        Get
            Return ResourceManager.GetString("TheFieldWithTheMapIdHasNotBeenConfigured", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property TheFileContainsErrorsAndNotPossibleToSave() As String
        Get
            Return ResourceManager.GetString("TheFileContainsErrorsAndNotPossibleToSave", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property TheFileDoesNotExists() As String
        Get
            Return ResourceManager.GetString("TheFileDoesNotExists", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property TheFileDoesNotExistsParameterBetweenParentheses() As String
        Get
            Return ResourceManager.GetString("TheFileDoesNotExistsParameterBetweenParentheses", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property TheFileDoesNotHaveTheExpectedVersion() As String
        Get
            Return ResourceManager.GetString("TheFileDoesNotHaveTheExpectedVersion", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property TheFileHasNotBeenSignedColon() As String
        Get
            Return ResourceManager.GetString("TheFileHasNotBeenSignedColon", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property TheFileIsAlreadySignedColon() As String
        Get
            Return ResourceManager.GetString("TheFileIsAlreadySignedColon", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property TheFileIsNotAsExpected() As String
        Get
            Return ResourceManager.GetString("TheFileIsNotAsExpected", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property TheFileMustHaveZipExtension() As String
        Get
            Return ResourceManager.GetString("TheFileMustHaveZipExtension", resourceCulture)
        End Get
    End Property
End Class
End Namespace
