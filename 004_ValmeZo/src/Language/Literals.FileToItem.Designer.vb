Imports System.Globalization
Imports System.Resources

Namespace Language
Partial Public Class Literals

    Public Shared ReadOnly Property FileNotFoundParameter As String
        Get
            Return resourceManager.GetString("FileNotFoundParameter", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property FileOfParameterMbUploadedToColonParameter As String
        Get
            Return resourceManager.GetString("FileOfParameterMbUploadedToColonParameter", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property FilePathColon As String
        Get
            Return resourceManager.GetString("FilePathColon", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property FileRemovedFromRecentList As String
        Get
            Return resourceManager.GetString("FileRemovedFromRecentList", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property Files As String
        Get
            Return resourceManager.GetString("Files", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property FileSizeBytesBetweenParentheses As String
        Get
            Return resourceManager.GetString("FileSizeBytesBetweenParentheses", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property FileSizeParameterKb As String
        Get
            Return resourceManager.GetString("FileSizeParameterKb", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property FileToSaveNotSpecified As String
        Get
            Return resourceManager.GetString("FileToSaveNotSpecified", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property FileUpperCase As String
        Get
            Return resourceManager.GetString("FileUpperCase", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property Filter As String
        Get
            Return resourceManager.GetString("Filter", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property FilterBusinessItems As String
        Get
            Return resourceManager.GetString("FilterBusinessItems", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property FilterCatalogColon As String
        Get
            Return resourceManager.GetString("FilterCatalogColon", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property FilterColon As String
        Get
            Return resourceManager.GetString("FilterColon", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property FilteredBetweenParentheses As String
        Get
            Return resourceManager.GetString("FilteredBetweenParentheses", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property FilterForTheListOfValues As String
        Get
            Return resourceManager.GetString("FilterForTheListOfValues", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property FilterOfVisibleTablesColon As String
        Get
            Return resourceManager.GetString("FilterOfVisibleTablesColon", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property FilterOn As String
        Get
            Return resourceManager.GetString("FilterOn", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property FilterOnAllPanels As String
        Get
            Return resourceManager.GetString("FilterOnAllPanels", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property FilterOnAllSheets As String
        Get
            Return resourceManager.GetString("FilterOnAllSheets", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property FilterOnlyInThisPanel As String
        Get
            Return resourceManager.GetString("FilterOnlyInThisPanel", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property FilterOnlyOnThisSheet As String
        Get
            Return resourceManager.GetString("FilterOnlyOnThisSheet", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property FilterOnTheFollowingPanels As String
        Get
            Return resourceManager.GetString("FilterOnTheFollowingPanels", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property FilterProperties As String
        Get
            Return resourceManager.GetString("FilterProperties", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property Filters As String
        Get
            Return resourceManager.GetString("Filters", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property FiltersOfThisSheet As String
        Get
            Return resourceManager.GetString("FiltersOfThisSheet", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property FiltersWillAlwaysApplyToThePanelsWhereTheyAreIn As String
        Get
            Return resourceManager.GetString("FiltersWillAlwaysApplyToThePanelsWhereTheyAreIn", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property FilterTables As String
        Get
            Return resourceManager.GetString("FilterTables", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property FilterThisColumnInDependantPanels As String
        Get
            Return resourceManager.GetString("FilterThisColumnInDependantPanels", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property FinalActions As String
        Get
            Return resourceManager.GetString("FinalActions", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property FinalFilter As String
        Get
            Return resourceManager.GetString("FinalFilter", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property FirstLanguageColon As String
        Get
            Return resourceManager.GetString("FirstLanguageColon", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property FlatDark As String
        Get
            Return resourceManager.GetString("FlatDark", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property FlatLight As String
        Get
            Return resourceManager.GetString("FlatLight", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property FlipColors As String
        Get
            Return resourceManager.GetString("FlipColors", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property Folder As String
        Get
            Return resourceManager.GetString("Folder", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property FolderName As String
        Get
            Return resourceManager.GetString("FolderName", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property FolderProperties As String
        Get
            Return resourceManager.GetString("FolderProperties", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property FollowersList As String
        Get
            Return resourceManager.GetString("FollowersList", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property FollowingActionsHaveBeenExecutedColon As String
        Get
            Return resourceManager.GetString("FollowingActionsHaveBeenExecutedColon", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property FontColon As String
        Get
            Return resourceManager.GetString("FontColon", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property ForEachRow As String
        Get
            Return resourceManager.GetString("ForEachRow", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property ForeignKey As String
        Get
            Return resourceManager.GetString("ForeignKey", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property ForeignKeys As String
        Get
            Return resourceManager.GetString("ForeignKeys", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property Format As String
        Get
            Return resourceManager.GetString("Format", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property FormatColon As String
        Get
            Return resourceManager.GetString("FormatColon", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property FormatParenthesesParameterColumns As String
        Get
            Return resourceManager.GetString("FormatParenthesesParameterColumns", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property FormatSelection As String
        Get
            Return resourceManager.GetString("FormatSelection", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property FormatType As String
        Get
            Return resourceManager.GetString("FormatType", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property ForMoreInformationSeetheHelpAboutThe As String
        Get
            Return resourceManager.GetString("ForMoreInformationSeetheHelpAboutThe", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property Formula As String
        Get
            Return resourceManager.GetString("Formula", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property FormulaColon As String
        Get
            Return resourceManager.GetString("FormulaColon", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property FormulaEditor As String
        Get
            Return resourceManager.GetString("FormulaEditor", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property FormulaFromExistingColumnsInQuery As String
        Get
            Return resourceManager.GetString("FormulaFromExistingColumnsInQuery", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property FormulaValidatedCorrectly As String
        Get
            Return resourceManager.GetString("FormulaValidatedCorrectly", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property FrameworkDotNetColonParameter As String
        Get
            Return resourceManager.GetString("FrameworkDotNetColonParameter", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property France As String
        Get
            Return resourceManager.GetString("France", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property French As String
        Get
            Return resourceManager.GetString("French", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property FromLeftToRight As String
        Get
            Return resourceManager.GetString("FromLeftToRight", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property FullNameColon As String
        Get
            Return resourceManager.GetString("FullNameColon", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property FullStackedAreas As String
        Get
            Return resourceManager.GetString("FullStackedAreas", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property FullStackedBars As String
        Get
            Return resourceManager.GetString("FullStackedBars", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property FunctionNameParenthesesIncludingTheSchemaColon As String
        Get
            Return resourceManager.GetString("FunctionNameParenthesesIncludingTheSchemaColon", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property Funnel As String
        Get
            Return resourceManager.GetString("Funnel", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property Futuristic As String
        Get
            Return resourceManager.GetString("Futuristic", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property Gantt As String
        Get
            Return resourceManager.GetString("Gantt", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property Gauges As String
        Get
            Return resourceManager.GetString("Gauges", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property GaugeUpperCase As String
        Get
            Return resourceManager.GetString("GaugeUpperCase", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property General As String
        Get
            Return resourceManager.GetString("General", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property GeneralBetweenParentheses As String
        Get
            Return resourceManager.GetString("GeneralBetweenParentheses", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property GeneralOptions As String
        Get
            Return resourceManager.GetString("GeneralOptions", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property GenerateCodeForTheClientSideColon As String
        Get
            Return resourceManager.GetString("GenerateCodeForTheClientSideColon", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property GenerateCodeWhenSavingCatalog As String
        Get
            Return resourceManager.GetString("GenerateCodeWhenSavingCatalog", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property GenerateJob As String
        Get
            Return resourceManager.GetString("GenerateJob", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property GeneratePrintableReport As String
        Get
            Return resourceManager.GetString("GeneratePrintableReport", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property GenerateReport As String
        Get
            Return resourceManager.GetString("GenerateReport", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property GeneratingFile As String
        Get
            Return resourceManager.GetString("GeneratingFile", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property GeneratingParameterBetweenQuotes As String
        Get
            Return resourceManager.GetString("GeneratingParameterBetweenQuotes", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property GeneratingReportElipsis As String
        Get
            Return resourceManager.GetString("GeneratingReportElipsis", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property Generic As String
        Get
            Return resourceManager.GetString("Generic", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property GenericColonParameter As String
        Get
            Return resourceManager.GetString("GenericColonParameter", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property GeographicalDimensionsUsageInformation As String
        Get
            Return resourceManager.GetString("GeographicalDimensionsUsageInformation", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property GeographicDimension As String
        Get
            Return resourceManager.GetString("GeographicDimension", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property German As String
        Get
            Return resourceManager.GetString("German", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property Germany As String
        Get
            Return resourceManager.GetString("Germany", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property GetCall As String
        Get
            Return resourceManager.GetString("GetCall", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property GetsACollectionOfDatagridColumns As String
        Get
            Return resourceManager.GetString("GetsACollectionOfDatagridColumns", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property GetsOrSetsACollectionUsedToGenerateTheDatagridContent As String
        Get
            Return resourceManager.GetString("GetsOrSetsACollectionUsedToGenerateTheDatagridContent", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property Gibraltar As String
        Get
            Return resourceManager.GetString("Gibraltar", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property GitHubCredentials As String
        Get
            Return resourceManager.GetString("GitHubCredentials", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property GoogleAuthenticationKeys As String
        Get
            Return resourceManager.GetString("GoogleAuthenticationKeys", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property GoogleAuthenticationKeysColon As String
        Get
            Return resourceManager.GetString("GoogleAuthenticationKeysColon", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property GoogleClientIdColon As String
        Get
            Return resourceManager.GetString("GoogleClientIdColon", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property GoogleClientSecretColon As String
        Get
            Return resourceManager.GetString("GoogleClientSecretColon", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property GoToDefinition As String
        Get
            Return resourceManager.GetString("GoToDefinition", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property Granted As String
        Get
            Return resourceManager.GetString("Granted", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property GreaterThan As String
        Get
            Return resourceManager.GetString("GreaterThan", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property GreaterThanOrEqualTo As String
        Get
            Return resourceManager.GetString("GreaterThanOrEqualTo", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property Greece As String
        Get
            Return resourceManager.GetString("Greece", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property Group As String
        Get
            Return resourceManager.GetString("Group", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property GroupColumnsColon As String
        Get
            Return resourceManager.GetString("GroupColumnsColon", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property GroupNotFoundTryUsingTheDistinguishedNamesOrFullPathParameterBetweenParentheses As String
        Get
            Return resourceManager.GetString("GroupNotFoundTryUsingTheDistinguishedNamesOrFullPathParameterBetweenParentheses", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property GroupsColon As String
        Get
            Return resourceManager.GetString("GroupsColon", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property GroupVerb As String
        Get
            Return resourceManager.GetString("GroupVerb", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property Guatemala As String
        Get
            Return resourceManager.GetString("Guatemala", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property Guinea As String
        Get
            Return resourceManager.GetString("Guinea", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property Haiti As String
        Get
            Return resourceManager.GetString("Haiti", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property HasDiferentFilesCountDotParameterBetweenParentheses As String
        Get
            Return resourceManager.GetString("HasDiferentFilesCountDotParameterBetweenParentheses", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property HasDiferentSubfoldersCountDotParameterBetweenParentheses As String
        Get
            Return resourceManager.GetString("HasDiferentSubfoldersCountDotParameterBetweenParentheses", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property HasErrors As String
        Get
            Return resourceManager.GetString("HasErrors", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property Help As String
        Get
            Return resourceManager.GetString("Help", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property HelpAboutSydadexFunctions As String
        Get
            Return resourceManager.GetString("HelpAboutSydadexFunctions", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property HelpFunctionParameter As String
        Get
            Return resourceManager.GetString("HelpFunctionParameter", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property HelpViewParameter As String
        Get
            Return resourceManager.GetString("HelpViewParameter", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property HiddenColumn As String
        Get
            Return resourceManager.GetString("HiddenColumn", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property Hide As String
        Get
            Return resourceManager.GetString("Hide", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property HideParenthesesParameterColumns As String
        Get
            Return resourceManager.GetString("HideParenthesesParameterColumns", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property HideSheets As String
        Get
            Return resourceManager.GetString("HideSheets", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property HierarchicalDimension As String
        Get
            Return resourceManager.GetString("HierarchicalDimension", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property HierarchicalTable As String
        Get
            Return resourceManager.GetString("HierarchicalTable", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property HighColon As String
        Get
            Return resourceManager.GetString("HighColon", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property HighlightCompatibleObjects As String
        Get
            Return resourceManager.GetString("HighlightCompatibleObjects", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property HomeUpperCase As String
        Get
            Return resourceManager.GetString("HomeUpperCase", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property Honduras As String
        Get
            Return resourceManager.GetString("Honduras", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property Horizontal As String
        Get
            Return resourceManager.GetString("Horizontal", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property HorizontalPlural As String
        Get
            Return resourceManager.GetString("HorizontalPlural", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property Hyperlink As String
        Get
            Return resourceManager.GetString("Hyperlink", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property HyperlinkColon As String
        Get
            Return resourceManager.GetString("HyperlinkColon", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property HyperlinkModeColon As String
        Get
            Return resourceManager.GetString("HyperlinkModeColon", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property HyphenHyphenServiceUrlColonParameter As String
        Get
            Return resourceManager.GetString("HyphenHyphenServiceUrlColonParameter", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property IAlreadyHaveALicense As String
        Get
            Return resourceManager.GetString("IAlreadyHaveALicense", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property IAlreadyHaveALicenseNumber As String
        Get
            Return resourceManager.GetString("IAlreadyHaveALicenseNumber", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property Identification As String
        Get
            Return resourceManager.GetString("Identification", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property IdFieldColon As String
        Get
            Return resourceManager.GetString("IdFieldColon", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property IdFieldForMapColon As String
        Get
            Return resourceManager.GetString("IdFieldForMapColon", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property IdOfMap As String
        Get
            Return resourceManager.GetString("IdOfMap", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property IdUpperCaseColon As String
        Get
            Return resourceManager.GetString("IdUpperCaseColon", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property IfAutomaticUpdatesNotWorkYouCanFindInformationInTheFileSquirrelSetupLogBetweenQuotes As String
        Get
            Return resourceManager.GetString("IfAutomaticUpdatesNotWorkYouCanFindInformationInTheFileSquirrelSetupLogBetweenQu" & _
                    "otes", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property IfFindErrorsInAnyTranslationHelpUsByWritingUsToInfoSydadexDotNet As String
        Get
            Return resourceManager.GetString("IfFindErrorsInAnyTranslationHelpUsByWritingUsToInfoSydadexDotNet", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property IfNotHaveValidLicenseNumberCanRequestForFreeAtFollowingAddressColon As String
        Get
            Return resourceManager.GetString("IfNotHaveValidLicenseNumberCanRequestForFreeAtFollowingAddressColon", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property IfThereIsAnyIssueWeWouldLikeKnowSoWeCanCorrectItAskHaveAnyQuestionsProblemsOrIssues As String
        Get
            Return resourceManager.GetString("IfThereIsAnyIssueWeWouldLikeKnowSoWeCanCorrectItAskHaveAnyQuestionsProblemsOrIs" & _
                    "sues", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property IfYouCheckThisOptionSydadexServerWillSendConnectionStringToClientsAndSydadexAnalysisWillConnectDirectlyToDatabase As String
        Get
            Return resourceManager.GetString("IfYouCheckThisOptionSydadexServerWillSendConnectionStringToClientsAndSydadexAnalysis" & _
                    "WillConnectDirectlyToDatabase", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property IfYouHaveAProblemWithTheCurrentVersionYouCanContinueUsingOneOfTheseVersionsAvailableOnYourComputer As String
        Get
            Return resourceManager.GetString("IfYouHaveAProblemWithTheCurrentVersionYouCanContinueUsingOneOfTheseVersionsAvai" & _
                    "lableOnYourComputer", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property IfYouLoseOrForgetYourPasswordItCannotBeRecovered As String
        Get
            Return resourceManager.GetString("IfYouLoseOrForgetYourPasswordItCannotBeRecovered", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property Image As String
        Get
            Return resourceManager.GetString("Image", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property ImageFiles As String
        Get
            Return resourceManager.GetString("ImageFiles", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property ImageParentheses32x32Colon As String
        Get
            Return resourceManager.GetString("ImageParentheses32x32Colon", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property ImportedFields As String
        Get
            Return resourceManager.GetString("ImportedFields", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property ImportedTables As String
        Get
            Return resourceManager.GetString("ImportedTables", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property ImportReferencedTable As String
        Get
            Return resourceManager.GetString("ImportReferencedTable", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property ImportReport As String
        Get
            Return resourceManager.GetString("ImportReport", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property ImportRoutine As String
        Get
            Return resourceManager.GetString("ImportRoutine", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property ImportTable As String
        Get
            Return resourceManager.GetString("ImportTable", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property ImportTableParenthesesWithAlias As String
        Get
            Return resourceManager.GetString("ImportTableParenthesesWithAlias", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property IncludeDateInFileName As String
        Get
            Return resourceManager.GetString("IncludeDateInFileName", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property IncludeFinalFilter As String
        Get
            Return resourceManager.GetString("IncludeFinalFilter", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property IncludeInTheProject As String
        Get
            Return resourceManager.GetString("IncludeInTheProject", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property IncorrectExpressionColonParameter As String
        Get
            Return resourceManager.GetString("IncorrectExpressionColonParameter", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property IncorrectFileFormat As String
        Get
            Return resourceManager.GetString("IncorrectFileFormat", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property IncorrectInstallation As String
        Get
            Return resourceManager.GetString("IncorrectInstallation", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property Index As String
        Get
            Return resourceManager.GetString("Index", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property IndexNameColonParameter As String
        Get
            Return resourceManager.GetString("IndexNameColonParameter", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property India As String
        Get
            Return resourceManager.GetString("India", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property IndicatesWhetherVariableModificationsAreMadeDirectlyOnTheListOrInACopy As String
        Get
            Return resourceManager.GetString("IndicatesWhetherVariableModificationsAreMadeDirectlyOnTheListOrInACopy", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property Indicator As String
        Get
            Return resourceManager.GetString("Indicator", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property IndicatorColon As String
        Get
            Return resourceManager.GetString("IndicatorColon", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property Indices As String
        Get
            Return resourceManager.GetString("Indices", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property Information As String
        Get
            Return resourceManager.GetString("Information", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property InformationAboutTheUpdatesAllUpperCase As String
        Get
            Return resourceManager.GetString("InformationAboutTheUpdatesAllUpperCase", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property InformationColon As String
        Get
            Return resourceManager.GetString("InformationColon", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property Inherited As String
        Get
            Return resourceManager.GetString("Inherited", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property InheritedPermissions As String
        Get
            Return resourceManager.GetString("InheritedPermissions", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property InitialActionExecutedSuccessfully As String
        Get
            Return resourceManager.GetString("InitialActionExecutedSuccessfully", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property InitializationMethodNotStaticExceptionMessage As String
        Get
            Return resourceManager.GetString("InitializationMethodNotStaticExceptionMessage", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property InitiallyDeferredColonParameter As String
        Get
            Return resourceManager.GetString("InitiallyDeferredColonParameter", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property InitialProjectColon As String
        Get
            Return resourceManager.GetString("InitialProjectColon", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property InOrderToCalculateJoinAutomaticallyIsNecessarySelectSameNumberOfFieldsInTheTwoTables As String
        Get
            Return resourceManager.GetString("InOrderToCalculateJoinAutomaticallyIsNecessarySelectSameNumberOfFieldsInTheTwoTa" & _
                    "bles", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property InputModeColon As String
        Get
            Return resourceManager.GetString("InputModeColon", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property InsertionDateColon As String
        Get
            Return resourceManager.GetString("InsertionDateColon", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property Installation As String
        Get
            Return resourceManager.GetString("Installation", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property InstallationTypeColon As String
        Get
            Return resourceManager.GetString("InstallationTypeColon", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property InstallationTypeColonParameter As String
        Get
            Return resourceManager.GetString("InstallationTypeColonParameter", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property InstalledPrograms As String
        Get
            Return resourceManager.GetString("InstalledPrograms", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property InstalledVersionColon As String
        Get
            Return resourceManager.GetString("InstalledVersionColon", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property InstalledVersions As String
        Get
            Return resourceManager.GetString("InstalledVersions", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property InstallingSydadexServer As String
        Get
            Return resourceManager.GetString("InstallingSydadexServer", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property Instruction As String
        Get
            Return resourceManager.GetString("Instruction", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property InstructionNotASELECTStatement As String
        Get
            Return resourceManager.GetString("InstructionNotASELECTStatement", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property Intelligent As String
        Get
            Return resourceManager.GetString("Intelligent", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property IntentionallyCausedError As String
        Get
            Return resourceManager.GetString("IntentionallyCausedError", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property InterfaceLanguageColon As String
        Get
            Return resourceManager.GetString("InterfaceLanguageColon", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property InTheDefinitionOfBusinessItemParameterBetweenQuotesParameterNotDefinedParametersAreBeingUsed As String
        Get
            Return resourceManager.GetString("InTheDefinitionOfBusinessItemParameterBetweenQuotesParameterNotDefinedParameters" & _
                    "AreBeingUsed", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property InTheList As String
        Get
            Return resourceManager.GetString("InTheList", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property InTheRow As String
        Get
            Return resourceManager.GetString("InTheRow", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property InTheSubquery As String
        Get
            Return resourceManager.GetString("InTheSubquery", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property Inverted As String
        Get
            Return resourceManager.GetString("Inverted", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property InvertFilter As String
        Get
            Return resourceManager.GetString("InvertFilter", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property InvertTableColumnXNotUniqueValues As String
        Get
            Return resourceManager.GetString("InvertTableColumnXNotUniqueValues", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property Ireland As String
        Get
            Return resourceManager.GetString("Ireland", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property IsClusteredColonParameter As String
        Get
            Return resourceManager.GetString("IsClusteredColonParameter", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property IsDeferrableColonParameter As String
        Get
            Return resourceManager.GetString("IsDeferrableColonParameter", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property IsDisabledColonParameter As String
        Get
            Return resourceManager.GetString("IsDisabledColonParameter", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property IsGeographicalDimension As String
        Get
            Return resourceManager.GetString("IsGeographicalDimension", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property IsMeasure As String
        Get
            Return resourceManager.GetString("IsMeasure", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property IsNotNull As String
        Get
            Return resourceManager.GetString("IsNotNull", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property IsNull As String
        Get
            Return resourceManager.GetString("IsNull", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property IsNullable As String
        Get
            Return resourceManager.GetString("IsNullable", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property IsNullableColon As String
        Get
            Return resourceManager.GetString("IsNullableColon", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property IsPrimaryKeyColonParameter As String
        Get
            Return resourceManager.GetString("IsPrimaryKeyColonParameter", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property Israel As String
        Get
            Return resourceManager.GetString("Israel", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property IssueCreatedColon As String
        Get
            Return resourceManager.GetString("IssueCreatedColon", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property IssueCreatedOnGithubColon As String
        Get
            Return resourceManager.GetString("IssueCreatedOnGithubColon", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property IssueIsNotCreatedBecauseTheJobCompletedSuccessfully As String
        Get
            Return resourceManager.GetString("IssueIsNotCreatedBecauseTheJobCompletedSuccessfully", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property IssuesPage As String
        Get
            Return resourceManager.GetString("IssuesPage", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property IssuesPageColon As String
        Get
            Return resourceManager.GetString("IssuesPageColon", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property IsTimeTable As String
        Get
            Return resourceManager.GetString("IsTimeTable", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property IStyle As String
        Get
            Return resourceManager.GetString("IStyle", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property IsUniqueColonParameter As String
        Get
            Return resourceManager.GetString("IsUniqueColonParameter", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property Italian As String
        Get
            Return resourceManager.GetString("Italian", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property ItAllowsFilteringIndicatorsAndAnalyticalFunctions As String
        Get
            Return resourceManager.GetString("ItAllowsFilteringIndicatorsAndAnalyticalFunctions", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property Italy As String
        Get
            Return resourceManager.GetString("Italy", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property ItDoesNotExistsTheFileParameterBetweenQuotes As String
        Get
            Return resourceManager.GetString("ItDoesNotExistsTheFileParameterBetweenQuotes", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property ItemNotFoundColon As String
        Get
            Return resourceManager.GetString("ItemNotFoundColon", resourceCulture)
        End Get
    End Property

End Class
End Namespace
