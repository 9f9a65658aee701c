Option Strict On
Option Explicit On
Option Infer Off

Namespace Language

    '''<summary>
    '''  Clase de recurso fuertemente tipado, para buscar cadenas traducidas, etc.
    '''</summary>
    Partial Public Class Literals

        Public Shared ReadOnly Property NotValidXMLFileParameterBetweenParenthesesColonParameter() As String
            Get
                Return ResourceManager.GetString("NotValidXMLFileParameterBetweenParenthesesColonParameter", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property NoUserOrGroupHasBeenSelected() As String
            Get
                Return ResourceManager.GetString("NoUserOrGroupHasBeenSelected", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property NugetPackageColonParameter() As String
            Get
                Return ResourceManager.GetString("NugetPackageColonParameter", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property NugetSpecDoesNotHaveTheExpectedFormat() As String
            Get
                Return ResourceManager.GetString("NugetSpecDoesNotHaveTheExpectedFormat", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property NullActionsToExecuteExceptionMessage() As String
            Get
                Return ResourceManager.GetString("NullActionsToExecuteExceptionMessage", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property NullConditionExceptionMessage() As String
            Get
                Return ResourceManager.GetString("NullConditionExceptionMessage", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property NullSydadexSqlCodeToExecuteExceptionMessage() As String
            Get
                Return ResourceManager.GetString("NullSydadexSqlCodeToExecuteExceptionMessage", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property NullForEachActionsExceptionMessage() As String
            Get
                Return ResourceManager.GetString("NullForEachActionsExceptionMessage", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property NullForEachItemsExceptionMessage() As String
            Get
                Return ResourceManager.GetString("NullForEachItemsExceptionMessage", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property NullQueryParameterExceptionMessage() As String
            Get
                Return ResourceManager.GetString("NullQueryParameterExceptionMessage", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property NullValueLowerCase() As String
            Get
                Return ResourceManager.GetString("NullValueLowerCase", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Number() As String
            Get
                Return ResourceManager.GetString("Number", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property NumberOfColorsColon() As String
            Get
                Return ResourceManager.GetString("NumberOfColorsColon", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property NumberOfParameter() As String
            Get
                Return ResourceManager.GetString("NumberOfParameter", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property NumberOfRecordsColon() As String
            Get
                Return ResourceManager.GetString("NumberOfRecordsColon", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property NumberOfScalesColon() As String
            Get
                Return ResourceManager.GetString("NumberOfScalesColon", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Numerical() As String
            Get
                Return ResourceManager.GetString("Numerical", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ObjectArray() As String
            Get
                Return ResourceManager.GetString("ObjectArray", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ObjectForTheListOfValues() As String
            Get
                Return ResourceManager.GetString("ObjectForTheListOfValues", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Objects() As String
            Get
                Return ResourceManager.GetString("Objects", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ObjectsUsingParameter() As String
            Get
                Return ResourceManager.GetString("ObjectsUsingParameter", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Obsolete() As String
            Get
                Return ResourceManager.GetString("Obsolete", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ObtainDataParameterBetweenParentheses() As String
            Get
                Return ResourceManager.GetString("ObtainDataParameterBetweenParentheses", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property OderColumnsColon() As String
            Get
                Return ResourceManager.GetString("OderColumnsColon", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property OldBackupDeletedColonParameter() As String
            Get
                Return ResourceManager.GetString("OldBackupDeletedColonParameter", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property OnSydadexBusinessIntelligencePageWillFindInformationAboutTheCompanyAndOurProducts() As String
            Get
                Return ResourceManager.GetString("OnSydadexBusinessIntelligencePageWillFindInformationAboutTheCompanyAndOurProducts", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property OneColumn() As String
            Get
                Return ResourceManager.GetString("OneColumn", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property OneRow() As String
            Get
                Return ResourceManager.GetString("OneRow", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property OnlyASingleRecordCanBeDeletedOrUpdated() As String
            Get
                Return ResourceManager.GetString("OnlyASingleRecordCanBeDeletedOrUpdated", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property OnlyPaginaViewItemAndPaginaViewGroupItemAreAllowed() As String
            Get
                Return ResourceManager.GetString("OnlyPaginaViewItemAndPaginaViewGroupItemAreAllowed", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property OnlyTable() As String
            Get
                Return ResourceManager.GetString("OnlyTable", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Open() As String
            Get
                Return ResourceManager.GetString("Open", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property OpenAllSubfolder() As String
            Get
                Return ResourceManager.GetString("OpenAllSubfolder", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property OpenAsHtml() As String
            Get
                Return ResourceManager.GetString("OpenAsHtml", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property OpenAsMarkdown() As String
            Get
                Return ResourceManager.GetString("OpenAsMarkdown", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property OpenBrowser() As String
            Get
                Return ResourceManager.GetString("OpenBrowser", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property OpenCalendas() As String
            Get
                Return ResourceManager.GetString("OpenCalendas", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property OpenCatalog() As String
            Get
                Return ResourceManager.GetString("OpenCatalog", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property OpenElipsis() As String
            Get
                Return ResourceManager.GetString("OpenElipsis", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property OpenFileLocation() As String
            Get
                Return ResourceManager.GetString("OpenFileLocation", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property OpenInJobEditor() As String
            Get
                Return ResourceManager.GetString("OpenInJobEditor", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property OpenInTextEditor() As String
            Get
                Return ResourceManager.GetString("OpenInTextEditor", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property OpenLocation() As String
            Get
                Return ResourceManager.GetString("OpenLocation", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property OpenProject() As String
            Get
                Return ResourceManager.GetString("OpenProject", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property OpenReport() As String
            Get
                Return ResourceManager.GetString("OpenReport", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property OpenWindowsTaskScheduler() As String
            Get
                Return ResourceManager.GetString("OpenWindowsTaskScheduler", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property OperatingSystemColonParameter() As String
            Get
                Return ResourceManager.GetString("OperatingSystemColonParameter", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Options() As String
            Get
                Return ResourceManager.GetString("Options", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property OptionsUpperCase() As String
            Get
                Return ResourceManager.GetString("OptionsUpperCase", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property OrderByNotLocalized() As String
            Get
                Return ResourceManager.GetString("OrderByNotLocalized", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property OrderByPosition() As String
            Get
                Return ResourceManager.GetString("OrderByPosition", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property OrganizationColon() As String
            Get
                Return ResourceManager.GetString("OrganizationColon", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property OrganizationColonParameter() As String
            Get
                Return ResourceManager.GetString("OrganizationColonParameter", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property OrientationColon() As String
            Get
                Return ResourceManager.GetString("OrientationColon", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property OriginalNameColon() As String
            Get
                Return ResourceManager.GetString("OriginalNameColon", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property OrLowerCase() As String
            Get
                Return ResourceManager.GetString("OrLowerCase", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Others() As String
            Get
                Return ResourceManager.GetString("Others", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property OtherwiseACopyOfTheDocumentWillBeCreated() As String
            Get
                Return ResourceManager.GetString("OtherwiseACopyOfTheDocumentWillBeCreated", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property OutOfTheList() As String
            Get
                Return ResourceManager.GetString("OutOfTheList", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property OutputFolderNotSpecifiedParameterBetweenParentheses() As String
            Get
                Return ResourceManager.GetString("OutputFolderNotSpecifiedParameterBetweenParentheses", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property OutsideTheSubquery() As String
            Get
                Return ResourceManager.GetString("OutsideTheSubquery", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property OwnerColon() As String
            Get
                Return ResourceManager.GetString("OwnerColon", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property PageConfig() As String
            Get
                Return ResourceManager.GetString("PageConfig", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property PageToGenerateNotSpecifiedParameter() As String
            Get
                Return ResourceManager.GetString("PageToGenerateNotSpecifiedParameter", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Panama() As String
            Get
                Return ResourceManager.GetString("Panama", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property PanelParameter() As String
            Get
                Return ResourceManager.GetString("PanelParameter", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property PanelProperties() As String
            Get
                Return ResourceManager.GetString("PanelProperties", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property PanelQuery() As String
            Get
                Return ResourceManager.GetString("PanelQuery", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Paraguay() As String
            Get
                Return ResourceManager.GetString("Paraguay", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ParallelExecutionEnds() As String
            Get
                Return ResourceManager.GetString("ParallelExecutionEnds", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ParallelExecutionParenthesesParameterActions() As String
            Get
                Return ResourceManager.GetString("ParallelExecutionParenthesesParameterActions", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Parameter() As String
            Get
                Return ResourceManager.GetString("Parameter", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ParameterAccumulated() As String
            Get
                Return ResourceManager.GetString("ParameterAccumulated", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ParameterAlreadyExistsAskWantReplaceIt() As String
            Get
                Return ResourceManager.GetString("ParameterAlreadyExistsAskWantReplaceIt", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ParameterAndParameter() As String
            Get
                Return ResourceManager.GetString("ParameterAndParameter", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ParameterBetweenQuotesColonParameterTimesRead() As String
            Get
                Return ResourceManager.GetString("ParameterBetweenQuotesColonParameterTimesRead", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ParameterBetweenQuotesDeletesSuccessfully() As String
            Get
                Return ResourceManager.GetString("ParameterBetweenQuotesDeletesSuccessfully", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ParameterBetweenQuotesSuccessfullyVerified() As String
            Get
                Return ResourceManager.GetString("ParameterBetweenQuotesSuccessfullyVerified", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ParameterBetweenSquareBracketsNotAResourceFolder() As String
            Get
                Return ResourceManager.GetString("ParameterBetweenSquareBracketsNotAResourceFolder", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ParameterColon() As String
            Get
                Return ResourceManager.GetString("ParameterColon", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ParameterColumns() As String
            Get
                Return ResourceManager.GetString("ParameterColumns", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ParameterCorrectlyExecuted() As String
            Get
                Return ResourceManager.GetString("ParameterCorrectlyExecuted", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ParameterCount() As String
            Get
                Return ResourceManager.GetString("ParameterCount", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ParameterDifferentCombinationsHaveBeenFound() As String
            Get
                Return ResourceManager.GetString("ParameterDifferentCombinationsHaveBeenFound", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ParameterEmpty() As String
            Get
                Return ResourceManager.GetString("ParameterEmpty", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ParameterFilteredByParameter() As String
            Get
                Return ResourceManager.GetString("ParameterFilteredByParameter", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ParameterHasBeenAccessedSuccessfully() As String
            Get
                Return ResourceManager.GetString("ParameterHasBeenAccessedSuccessfully", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ParameterIsNotDocumented() As String
            Get
                Return ResourceManager.GetString("ParameterIsNotDocumented", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ParameterIsUpdated() As String
            Get
                Return ResourceManager.GetString("ParameterIsUpdated", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ParameterizableBusinessItem() As String
            Get
                Return ResourceManager.GetString("ParameterizableBusinessItem", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ParameterLoadedAssembliesParenthesesParameterMb() As String
            Get
                Return ResourceManager.GetString("ParameterLoadedAssembliesParenthesesParameterMb", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ParameterManual() As String
            Get
                Return ResourceManager.GetString("ParameterManual", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ParameterNameWithSpacesExceptionMessage() As String
            Get
                Return ResourceManager.GetString("ParameterNameWithSpacesExceptionMessage", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ParameterNotDefined() As String
            Get
                Return ResourceManager.GetString("ParameterNotDefined", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ParameterReadonlyBetweenSquareBrackets() As String
            Get
                Return ResourceManager.GetString("ParameterReadonlyBetweenSquareBrackets", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ParameterRecordsAffected() As String
            Get
                Return ResourceManager.GetString("ParameterRecordsAffected", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ParameterRows() As String
            Get
                Return ResourceManager.GetString("ParameterRows", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ParameterRowsRead() As String
            Get
                Return ResourceManager.GetString("ParameterRowsRead", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Parameters() As String
            Get
                Return ResourceManager.GetString("Parameters", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ParametersColon() As String
            Get
                Return ResourceManager.GetString("ParametersColon", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ParameterVisible() As String
            Get
                Return ResourceManager.GetString("ParameterVisible", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ParameterVisibles() As String
            Get
                Return ResourceManager.GetString("ParameterVisibles", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ParameterWarningColonNoViewModelsConstructorRegisteredForCollectionTypeParameter() As String
            Get
                Return ResourceManager.GetString("ParameterWarningColonNoViewModelsConstructorRegisteredForCollectionTypeParameter", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ParameterWillBeUpdatedAutomaticallyWhenNeedIt() As String
            Get
                Return ResourceManager.GetString("ParameterWillBeUpdatedAutomaticallyWhenNeedIt", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ParameterWillNotUpdateAutomatically() As String
            Get
                Return ResourceManager.GetString("ParameterWillNotUpdateAutomatically", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ParenthesesNoneSelected() As String
            Get
                Return ResourceManager.GetString("ParenthesesNoneSelected", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ParenthesesParameterMs() As String
            Get
                Return ResourceManager.GetString("ParenthesesParameterMs", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ParenthesesRestOfEurope() As String
            Get
                Return ResourceManager.GetString("ParenthesesRestOfEurope", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ParenthesesRestOfLatinAmerica() As String
            Get
                Return ResourceManager.GetString("ParenthesesRestOfLatinAmerica", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ParenthesesRestOfTheWorld() As String
            Get
                Return ResourceManager.GetString("ParenthesesRestOfTheWorld", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ParenthesesWithoutProxy() As String
            Get
                Return ResourceManager.GetString("ParenthesesWithoutProxy", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ParentIdFieldColon() As String
            Get
                Return ResourceManager.GetString("ParentIdFieldColon", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ParentIdUpperCaseColon() As String
            Get
                Return ResourceManager.GetString("ParentIdUpperCaseColon", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property PassAllToQuery() As String
            Get
                Return ResourceManager.GetString("PassAllToQuery", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property PassToFormula() As String
            Get
                Return ResourceManager.GetString("PassToFormula", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property PassToQuery() As String
            Get
                Return ResourceManager.GetString("PassToQuery", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property PassToQueryParenthesesCalculatedColumn() As String
            Get
                Return ResourceManager.GetString("PassToQueryParenthesesCalculatedColumn", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property PasswordColon() As String
            Get
                Return ResourceManager.GetString("PasswordColon", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property PasswordInvariantColon() As String
            Get
                Return ResourceManager.GetString("PasswordInvariantColon", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Paste() As String
            Get
                Return ResourceManager.GetString("Paste", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Path() As String
            Get
                Return ResourceManager.GetString("Path", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property PathColon() As String
            Get
                Return ResourceManager.GetString("PathColon", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property PathOrUrlOfTheCatalogColon() As String
            Get
                Return ResourceManager.GetString("PathOrUrlOfTheCatalogColon", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property PdfExport() As String
            Get
                Return ResourceManager.GetString("PdfExport", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Pending() As String
            Get
                Return ResourceManager.GetString("Pending", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Percentage() As String
            Get
                Return ResourceManager.GetString("Percentage", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property PercentageOfTheTotal() As String
            Get
                Return ResourceManager.GetString("PercentageOfTheTotal", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property PercentageOfTheTotalCountOfRecords() As String
            Get
                Return ResourceManager.GetString("PercentageOfTheTotalCountOfRecords", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property PercentageParameter() As String
            Get
                Return ResourceManager.GetString("PercentageParameter", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property PercentageSalesMarginAVsCostB() As String
            Get
                Return ResourceManager.GetString("PercentageSalesMarginAVsCostB", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property PercentageVariationOfAVsB() As String
            Get
                Return ResourceManager.GetString("PercentageVariationOfAVsB", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Percentile() As String
            Get
                Return ResourceManager.GetString("Percentile", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property PerformedBulkInsertOnParameter() As String
            Get
                Return ResourceManager.GetString("PerformedBulkInsertOnParameter", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property PerformedBulkInsertonParameterParenthesesParameterReadRecords() As String
            Get
                Return ResourceManager.GetString("PerformedBulkInsertonParameterParenthesesParameterReadRecords", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property PerhapsBeingUsedByAnotherProgram() As String
            Get
                Return ResourceManager.GetString("PerhapsBeingUsedByAnotherProgram", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property PerhapsHasBeenMoverOrDeleted() As String
            Get
                Return ResourceManager.GetString("PerhapsHasBeenMoverOrDeleted", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property PermissionsColon() As String
            Get
                Return ResourceManager.GetString("PermissionsColon", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property PermissionsEvaluatedSequentiallyInCaseContradictoryAssignmentsLastPrevailsIfNoPermissionApplicableDefaultApplicationPermissionsAreMaintained() As String
            Get
                Return ResourceManager.GetString("PermissionsEvaluatedSequentiallyInCaseContradictoryAssignmentsLastPrevailsIfNoPermi" &
                        "ssionApplicableDefaultApplicationPermissionsAreMaintained", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Peru() As String
            Get
                Return ResourceManager.GetString("Peru", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Philippines() As String
            Get
                Return ResourceManager.GetString("Philippines", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Pie() As String
            Get
                Return ResourceManager.GetString("Pie", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property PieChartsMapsNeedAtLeastOneIndicator() As String
            Get
                Return ResourceManager.GetString("PieChartsMapsNeedAtLeastOneIndicator", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property PivotTable() As String
            Get
                Return ResourceManager.GetString("PivotTable", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property PleaseWait() As String
            Get
                Return ResourceManager.GetString("PleaseWait", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property PngImage() As String
            Get
                Return ResourceManager.GetString("PngImage", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Points() As String
            Get
                Return ResourceManager.GetString("Points", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property PopupWindow() As String
            Get
                Return ResourceManager.GetString("PopupWindow", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property PortColon() As String
            Get
                Return ResourceManager.GetString("PortColon", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Portugal() As String
            Get
                Return ResourceManager.GetString("Portugal", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Portuguese() As String
            Get
                Return ResourceManager.GetString("Portuguese", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property PostCall() As String
            Get
                Return ResourceManager.GetString("PostCall", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property PostInTheParentResource() As String
            Get
                Return ResourceManager.GetString("PostInTheParentResource", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property PostprocessCodeColon() As String
            Get
                Return ResourceManager.GetString("PostprocessCodeColon", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property PreprocessCodeColon() As String
            Get
                Return ResourceManager.GetString("PreprocessCodeColon", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property PreviewColon() As String
            Get
                Return ResourceManager.GetString("PreviewColon", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Print() As String
            Get
                Return ResourceManager.GetString("Print", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property PrintableReport() As String
            Get
                Return ResourceManager.GetString("PrintableReport", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ProblemCheckingParameterParameter() As String
            Get
                Return ResourceManager.GetString("ProblemCheckingParameterParameter", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ProblemGettingPropertyParameterBetweenQuotesOfAParameterBetweenQuotes() As String
            Get
                Return ResourceManager.GetString("ProblemGettingPropertyParameterBetweenQuotesOfAParameterBetweenQuotes", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Procedure() As String
            Get
                Return ResourceManager.GetString("Procedure", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ProcedureColon() As String
            Get
                Return ResourceManager.GetString("ProcedureColon", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ProcedureNameParenthesesIncludingTheSchemaColon() As String
            Get
                Return ResourceManager.GetString("ProcedureNameParenthesesIncludingTheSchemaColon", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Procedures() As String
            Get
                Return ResourceManager.GetString("Procedures", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Processes() As String
            Get
                Return ResourceManager.GetString("Processes", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ProductActivated() As String
            Get
                Return ResourceManager.GetString("ProductActivated", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ProductKey() As String
            Get
                Return ResourceManager.GetString("ProductKey", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Profile() As String
            Get
                Return ResourceManager.GetString("Profile", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Progressive() As String
            Get
                Return ResourceManager.GetString("Progressive", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Project() As String
            Get
                Return ResourceManager.GetString("Project", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ProjectEnvironment() As String
            Get
                Return ResourceManager.GetString("ProjectEnvironment", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ProjectFiles() As String
            Get
                Return ResourceManager.GetString("ProjectFiles", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ProjectPage() As String
            Get
                Return ResourceManager.GetString("ProjectPage", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ProjectProperties() As String
            Get
                Return ResourceManager.GetString("ProjectProperties", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Projects() As String
            Get
                Return ResourceManager.GetString("Projects", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property PropagateSelectionToOtherPanels() As String
            Get
                Return ResourceManager.GetString("PropagateSelectionToOtherPanels", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property PropagationMode() As String
            Get
                Return ResourceManager.GetString("PropagationMode", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property PropagationModeToOtherPanelsOfThisSheet() As String
            Get
                Return ResourceManager.GetString("PropagationModeToOtherPanelsOfThisSheet", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property PropagationToAllPanels() As String
            Get
                Return ResourceManager.GetString("PropagationToAllPanels", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Properties() As String
            Get
                Return ResourceManager.GetString("Properties", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property PropertiesColon() As String
            Get
                Return ResourceManager.GetString("PropertiesColon", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property PropertyPArameterBetweenQuotesasNotBeenProperlyAssignedInParameter() As String
            Get
                Return ResourceManager.GetString("PropertyPArameterBetweenQuotesasNotBeenProperlyAssignedInParameter", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property PropertyParameterBetweenQuotesLinkedToIncorrectType() As String
            Get
                Return ResourceManager.GetString("PropertyParameterBetweenQuotesLinkedToIncorrectType", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property PropertyParameterBetweenQuotesNotFoundInObjectOfTypeParameterBetweenQuotes() As String
            Get
                Return ResourceManager.GetString("PropertyParameterBetweenQuotesNotFoundInObjectOfTypeParameterBetweenQuotes", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property PropertyParameterBetweenQuotesNotFoundInParameter() As String
            Get
                Return ResourceManager.GetString("PropertyParameterBetweenQuotesNotFoundInParameter", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ProtectDocumentWithPassword() As String
            Get
                Return ResourceManager.GetString("ProtectDocumentWithPassword", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ProxyColon() As String
            Get
                Return ResourceManager.GetString("ProxyColon", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property PublicationDateColon() As String
            Get
                Return ResourceManager.GetString("PublicationDateColon", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property PuertoRico() As String
            Get
                Return ResourceManager.GetString("PuertoRico", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property QuarterFieldColon() As String
            Get
                Return ResourceManager.GetString("QuarterFieldColon", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Queries() As String
            Get
                Return ResourceManager.GetString("Queries", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property QueriesColon() As String
            Get
                Return ResourceManager.GetString("QueriesColon", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property QueriesEditor() As String
            Get
                Return ResourceManager.GetString("QueriesEditor", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Query() As String
            Get
                Return ResourceManager.GetString("Query", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property QueryEditor() As String
            Get
                Return ResourceManager.GetString("QueryEditor", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property QueryExecutedSuccessfullyAt() As String
            Get
                Return ResourceManager.GetString("QueryExecutedSuccessfullyAt", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property QueryHistory() As String
            Get
                Return ResourceManager.GetString("QueryHistory", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property QueryProperties() As String
            Get
                Return ResourceManager.GetString("QueryProperties", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property QueryResultNotScalarExceptionMessage() As String
            Get
                Return ResourceManager.GetString("QueryResultNotScalarExceptionMessage", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property QueyUpperCase() As String
            Get
                Return ResourceManager.GetString("QueyUpperCase", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property RamMemoryColonParameterMb() As String
            Get
                Return ResourceManager.GetString("RamMemoryColonParameterMb", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property RankingAbc() As String
            Get
                Return ResourceManager.GetString("RankingAbc", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property RankingPercentage() As String
            Get
                Return ResourceManager.GetString("RankingPercentage", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Read() As String
            Get
                Return ResourceManager.GetString("Read", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ReadAndWrite() As String
            Get
                Return ResourceManager.GetString("ReadAndWrite", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ReadingParameter() As String
            Get
                Return ResourceManager.GetString("ReadingParameter", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ReadMetadataColonParameter() As String
            Get
                Return ResourceManager.GetString("ReadMetadataColonParameter", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ReadOnlyDocument() As String
            Get
                Return ResourceManager.GetString("ReadOnlyDocument", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ReadyToExtractAndLoadFileDataParameter() As String
            Get
                Return ResourceManager.GetString("ReadyToExtractAndLoadFileDataParameter", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ReadyToExtractAndLoadTableDataParameter() As String
            Get
                Return ResourceManager.GetString("ReadyToExtractAndLoadTableDataParameter", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Recalculate() As String
            Get
                Return ResourceManager.GetString("Recalculate", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property RecalculateDefaultFormat() As String
            Get
                Return ResourceManager.GetString("RecalculateDefaultFormat", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property RecentCatalogs() As String
            Get
                Return ResourceManager.GetString("RecentCatalogs", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property RecentCatalogsColon() As String
            Get
                Return ResourceManager.GetString("RecentCatalogsColon", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property RecentProjects() As String
            Get
                Return ResourceManager.GetString("RecentProjects", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property RecentReports() As String
            Get
                Return ResourceManager.GetString("RecentReports", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Recents() As String
            Get
                Return ResourceManager.GetString("Recents", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property RecipientsColon() As String
            Get
                Return ResourceManager.GetString("RecipientsColon", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property RecompileRequiredToIncorporateChanges() As String
            Get
                Return ResourceManager.GetString("RecompileRequiredToIncorporateChanges", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property RecordSydadexServerActivityInALogDatabase() As String
            Get
                Return ResourceManager.GetString("RecordSydadexServerActivityInALogDatabase", resourceCulture)
            End Get
        End Property
    End Class
End Namespace
