Namespace Language
Partial Public Class Literals

    Public Shared ReadOnly Property AuthenticationDateColon As String
        Get
            Return ResourceManager.GetString("AuthenticationDateColon", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property AuthenticationModeColon As String
        Get
            Return ResourceManager.GetString("AuthenticationModeColon", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property AuthorColon As String
        Get
            Return ResourceManager.GetString("AuthorColon", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property Authorization As String
        Get
            Return ResourceManager.GetString("Authorization", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property Authorizations As String
        Get
            Return ResourceManager.GetString("Authorizations", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property AutomateSubmissions As String
        Get
            Return ResourceManager.GetString("AutomateSubmissions", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property Automatic As String
        Get
            Return ResourceManager.GetString("Automatic", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property AutomaticDetection As String
        Get
            Return ResourceManager.GetString("AutomaticDetection", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property AutomaticUpdatesAreDisabled As String
        Get
            Return ResourceManager.GetString("AutomaticUpdatesAreDisabled", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property AutoRename As String
        Get
            Return ResourceManager.GetString("AutoRename", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property AutoRouteSydadexXmlFilesCxmlBetweenParentheses As String
        Get
            Return ResourceManager.GetString("AutoRouteSydadexXmlFilesCxmlBetweenParentheses", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property AutoRouteMarkdownFilesMdBetweenParentheses As String
        Get
            Return ResourceManager.GetString("AutoRouteMarkdownFilesMdBetweenParentheses", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property Available As String
        Get
            Return ResourceManager.GetString("Available", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property AvailableColumnsColon As String
        Get
            Return ResourceManager.GetString("AvailableColumnsColon", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property AvailableLanguagesColon As String
        Get
            Return ResourceManager.GetString("AvailableLanguagesColon", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property AVariableWithThisNameAlreadyExists As String
        Get
            Return ResourceManager.GetString("AVariableWithThisNameAlreadyExists", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property Average As String
        Get
            Return ResourceManager.GetString("Average", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property AverageDuration As String
        Get
            Return ResourceManager.GetString("AverageDuration", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property AvoidIncludingTheSameTableSeveralTimesInTheSameDiagramColon As String
        Get
            Return ResourceManager.GetString("AvoidIncludingTheSameTableSeveralTimesInTheSameDiagramColon", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property Awaiting As String
        Get
            Return ResourceManager.GetString("Awaiting", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property AwaitingElipsis As String
        Get
            Return ResourceManager.GetString("AwaitingElipsis", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property Back As String
        Get
            Return ResourceManager.GetString("Back", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property BackgroundColorColon As String
        Get
            Return ResourceManager.GetString("BackgroundColorColon", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property BackupsFolder As String
        Get
            Return ResourceManager.GetString("BackupsFolder", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property BackupStartsAtColon As String
        Get
            Return ResourceManager.GetString("BackupStartsAtColon", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property BadExtensionDefinitionExceptionMessage As String
        Get
            Return ResourceManager.GetString("BadExtensionDefinitionExceptionMessage", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property BadRouteDefinitionColonParameter As String
        Get
            Return ResourceManager.GetString("BadRouteDefinitionColonParameter", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property BadSegmentDefinitionColonParameter As String
        Get
            Return ResourceManager.GetString("BadSegmentDefinitionColonParameter", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property BakDirectoryNotSpecified As String
        Get
            Return ResourceManager.GetString("BakDirectoryNotSpecified", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property Bar As String
        Get
            Return ResourceManager.GetString("Bar", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property Bars As String
        Get
            Return ResourceManager.GetString("Bars", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property BaseDirectoryNotSpecified As String
        Get
            Return ResourceManager.GetString("BaseDirectoryNotSpecified", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property Basics As String
        Get
            Return ResourceManager.GetString("Basics", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property Basque As String
        Get
            Return ResourceManager.GetString("Basque", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property BatchFiles As String
        Get
            Return ResourceManager.GetString("BatchFiles", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property Belgium As String
        Get
            Return ResourceManager.GetString("Belgium", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property Below As String
        Get
            Return ResourceManager.GetString("Below", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property Between As String
        Get
            Return ResourceManager.GetString("Between", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property BetweenAllSydadexApplicationsAndUsersOfThisMachine As String
        Get
            Return ResourceManager.GetString("BetweenAllSydadexApplicationsAndUsersOfThisMachine", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property BetweenAllSydadexApplicationsOfThisUser As String
        Get
            Return ResourceManager.GetString("BetweenAllSydadexApplicationsOfThisUser", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property BindingErrorsColon As String
        Get
            Return ResourceManager.GetString("BindingErrorsColon", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property Bindings As String
        Get
            Return ResourceManager.GetString("Bindings", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property BindingsColon As String
        Get
            Return ResourceManager.GetString("BindingsColon", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property BlankProject As String
        Get
            Return ResourceManager.GetString("BlankProject", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property BmpImage As String
        Get
            Return ResourceManager.GetString("BmpImage", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property Bolivia As String
        Get
            Return ResourceManager.GetString("Bolivia", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property Bottom As String
        Get
            Return ResourceManager.GetString("Bottom", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property BottomColon As String
        Get
            Return ResourceManager.GetString("BottomColon", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property BranchColon As String
        Get
            Return ResourceManager.GetString("BranchColon", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property BranchNotFoundColonParameter As String
        Get
            Return ResourceManager.GetString("BranchNotFoundColonParameter", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property Brazil As String
        Get
            Return ResourceManager.GetString("Brazil", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property Browse As String
        Get
            Return ResourceManager.GetString("Browse", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property Bubbles As String
        Get
            Return ResourceManager.GetString("Bubbles", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property BucketNameColon As String
        Get
            Return ResourceManager.GetString("BucketNameColon", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property BucketRegionMustBeSpecified As String
        Get
            Return ResourceManager.GetString("BucketRegionMustBeSpecified", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property Bulgaria As String
        Get
            Return ResourceManager.GetString("Bulgaria", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property Bundle As String
        Get
            Return ResourceManager.GetString("Bundle", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property Bundled As String
        Get
            Return ResourceManager.GetString("Bundled", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property BusinessActionsColon As String
        Get
            Return ResourceManager.GetString("BusinessActionsColon", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property BusinessItem As String
        Get
            Return ResourceManager.GetString("BusinessItem", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property BusinessItemColon As String
        Get
            Return ResourceManager.GetString("BusinessItemColon", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property BusinessItemDefinitionTooLongMessage As String
        Get
            Return ResourceManager.GetString("BusinessItemDefinitionTooLongMessage", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property BusinessItemEmptyDefinitionMessage As String
        Get
            Return ResourceManager.GetString("BusinessItemEmptyDefinitionMessage", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property BusinessItemEmptyNameMessage As String
        Get
            Return ResourceManager.GetString("BusinessItemEmptyNameMessage", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property BusinessItems As String
        Get
            Return ResourceManager.GetString("BusinessItems", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property BusinessItemsColon As String
        Get
            Return ResourceManager.GetString("BusinessItemsColon", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property BusinessItemsTranslatedFromParameterToParameter As String
        Get
            Return ResourceManager.GetString("BusinessItemsTranslatedFromParameterToParameter", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property CalculatedParameter As String
        Get
            Return ResourceManager.GetString("CalculatedParameter", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property CalculateWhereClauseAutomatically As String
        Get
            Return ResourceManager.GetString("CalculateWhereClauseAutomatically", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property CalculatingDataTypeOfTheBusinessItemsThisActionOnlyNecessaryOncePerCatalog As String
        Get
            Return ResourceManager.GetString("CalculatingDataTypeOfTheBusinessItemsThisActionOnlyNecessaryOncePerCatalog", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property Calculator As String
        Get
            Return ResourceManager.GetString("Calculator", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property Calendar As String
        Get
            Return ResourceManager.GetString("Calendar", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property CalendasCredentials As String
        Get
            Return ResourceManager.GetString("CalendasCredentials", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property CalendasIdAndCalendasTokenMustBeSpecified As String
        Get
            Return ResourceManager.GetString("CalendasIdAndCalendasTokenMustBeSpecified", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property CalendasIsAProjectManagementToolWhereYouCanCreateCalendarsAndRegisterEvents As String
        Get
            Return ResourceManager.GetString("CalendasIsAProjectManagementToolWhereYouCanCreateCalendarsAndRegisterEvents", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property Canada As String
        Get
            Return ResourceManager.GetString("Canada", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property Cancel As String
        Get
            Return ResourceManager.GetString("Cancel", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property Cancelling As String
        Get
            Return ResourceManager.GetString("Cancelling", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property Candle As String
        Get
            Return ResourceManager.GetString("Candle", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property CannotBeQueriesWithSameName As String
        Get
            Return ResourceManager.GetString("CannotBeQueriesWithSameName", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property CannotBeRepresentedMapsWithMoreThanTwoThousandRecords As String
        Get
            Return ResourceManager.GetString("CannotBeRepresentedMapsWithMoreThanTwoThousandRecords", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property CannotChangeItemTypeWhenFoldersAndBusinessITemsHaveBeenSelectedAtTheSameTime As String
        Get
            Return ResourceManager.GetString("CannotChangeItemTypeWhenFoldersAndBusinessITemsHaveBeenSelectedAtTheSameTime", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property CannotConnectToTheServerColon As String
        Get
            Return ResourceManager.GetString("CannotConnectToTheServerColon", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property CannotCreateEngineUndefinedHandlerFile As String
        Get
            Return ResourceManager.GetString("CannotCreateEngineUndefinedHandlerFile", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property CannotCreateNewProjectInSelectedPathBecauseAlreadyContainsProjectOrItIsInsideAnotherProject As String
        Get
            Return ResourceManager.GetString("CannotCreateNewProjectInSelectedPathBecauseAlreadyContainsProjectOrItIsInsideAnotherProject", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property CannotCreateThisJoinsBecausePathFromParameterToPArameterAlreadyExistsAndCircularJoinWouldBeCreated As String
        Get
            Return ResourceManager.GetString("CannotCreateThisJoinsBecausePathFromParameterToPArameterAlreadyExistsAndCircularJoinWouldBeCre" &
                    "ated", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property CannotDisplayTheResultBecauseSomeRecordWasFoundWithoutADate As String
        Get
            Return ResourceManager.GetString("CannotDisplayTheResultBecauseSomeRecordWasFoundWithoutADate", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property CannotEditTheCurrentTableBecauseItWasNotGeneratedWithSydadexExcel As String
        Get
            Return ResourceManager.GetString("CannotEditTheCurrentTableBecauseItWasNotGeneratedWithSydadexExcel", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property CannotLoadTheDbfMapFile As String
        Get
            Return ResourceManager.GetString("CannotLoadTheDbfMapFile", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property CannotLoadTheShpMapFile As String
        Get
            Return ResourceManager.GetString("CannotLoadTheShpMapFile", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property CannotLocateMapFileParameterBetweenQuotes As String
        Get
            Return ResourceManager.GetString("CannotLocateMapFileParameterBetweenQuotes", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property CannotRenameFileBecauseAnotherFileNamedParameterBetweenQuotesAlreadyExists As String
        Get
            Return ResourceManager.GetString("CannotRenameFileBecauseAnotherFileNamedParameterBetweenQuotesAlreadyExists", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property CannotRepresentAnyKindOfChartWithMoreThanTenThousandRecords As String
        Get
            Return ResourceManager.GetString("CannotRepresentAnyKindOfChartWithMoreThanTenThousandRecords", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property CannotRepresentBarOrPieChartsWithMoreThanThousandRecords As String
        Get
            Return ResourceManager.GetString("CannotRepresentBarOrPieChartsWithMoreThanThousandRecords", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property CannotSaveIntoFolderParameterBetweenQuotes As String
        Get
            Return ResourceManager.GetString("CannotSaveIntoFolderParameterBetweenQuotes", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property CannotSelectTheSameBusinessItemToDelete As String
        Get
            Return ResourceManager.GetString("CannotSelectTheSameBusinessItemToDelete", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property CannotUploadTheFileBecauseItDoesNotExists As String
        Get
            Return ResourceManager.GetString("CannotUploadTheFileBecauseItDoesNotExists", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property Car As String
        Get
            Return ResourceManager.GetString("Car", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property Cards As String
        Get
            Return ResourceManager.GetString("Cards", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property Catalan As String
        Get
            Return ResourceManager.GetString("Catalan", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property Catalog As String
        Get
            Return ResourceManager.GetString("Catalog", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property CatalogColon As String
        Get
            Return ResourceManager.GetString("CatalogColon", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property CatalogLocation As String
        Get
            Return ResourceManager.GetString("CatalogLocation", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property CatalogNotFoundParameterBetweenParentheses As String
        Get
            Return ResourceManager.GetString("CatalogNotFoundParameterBetweenParentheses", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property CatalogParameter As String
        Get
            Return ResourceManager.GetString("CatalogParameter", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property CatalogProperties As String
        Get
            Return ResourceManager.GetString("CatalogProperties", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property Catalogs As String
        Get
            Return ResourceManager.GetString("Catalogs", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property CatalogsAuthorizations As String
        Get
            Return ResourceManager.GetString("CatalogsAuthorizations", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property CatalogsColon As String
        Get
            Return ResourceManager.GetString("CatalogsColon", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property CatalogsLocationColon As String
        Get
            Return ResourceManager.GetString("CatalogsLocationColon", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property Category As String
        Get
            Return ResourceManager.GetString("Category", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property Centered As String
        Get
            Return ResourceManager.GetString("Centered", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property ChangeCatalog As String
        Get
            Return ResourceManager.GetString("ChangeCatalog", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property ChangeItemType As String
        Get
            Return ResourceManager.GetString("ChangeItemType", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property ChangeLicenseNumber As String
        Get
            Return ResourceManager.GetString("ChangeLicenseNumber", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property ChangeName As String
        Get
            Return ResourceManager.GetString("ChangeName", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property Chart As String
        Get
            Return ResourceManager.GetString("Chart", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property ChartColorPaletteColon As String
        Get
            Return ResourceManager.GetString("ChartColorPaletteColon", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property ChartSettings As String
        Get
            Return ResourceManager.GetString("ChartSettings", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property ChartType As String
        Get
            Return ResourceManager.GetString("ChartType", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property Check As String
        Get
            Return ResourceManager.GetString("Check", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property CheckAccessForColon As String
        Get
            Return ResourceManager.GetString("CheckAccessForColon", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property CheckAll As String
        Get
            Return ResourceManager.GetString("CheckAll", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property CheckAllTablesStructures As String
        Get
            Return ResourceManager.GetString("CheckAllTablesStructures", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property CheckBoxesOfButtonsYouWantToUseInProject As String
        Get
            Return ResourceManager.GetString("CheckBoxesOfButtonsYouWantToUseInProject", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property CheckConnection As String
        Get
            Return ResourceManager.GetString("CheckConnection", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property CheckCurrent As String
        Get
            Return ResourceManager.GetString("CheckCurrent", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property CheckFields As String
        Get
            Return ResourceManager.GetString("CheckFields", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property CheckingForUpdatesElipsis As String
        Get
            Return ResourceManager.GetString("CheckingForUpdatesElipsis", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property CheckItems As String
        Get
            Return ResourceManager.GetString("CheckItems", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property CheckJoin As String
        Get
            Return ResourceManager.GetString("CheckJoin", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property CheckJoins As String
        Get
            Return ResourceManager.GetString("CheckJoins", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property CheckNow As String
        Get
            Return ResourceManager.GetString("CheckNow", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property CheckStatus As String
        Get
            Return ResourceManager.GetString("CheckStatus", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property CheckTheSydadexWikiToDiscoverAllTheFeatures As String
        Get
            Return ResourceManager.GetString("CheckTheSydadexWikiToDiscoverAllTheFeatures", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property CheckTheDatabaseStructure As String
        Get
            Return ResourceManager.GetString("CheckTheDatabaseStructure", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property CheckTheInternetConnectionAndThatTheServerIsWorkingProperly As String
        Get
            Return ResourceManager.GetString("CheckTheInternetConnectionAndThatTheServerIsWorkingProperly", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property CheckUniqueness As String
        Get
            Return ResourceManager.GetString("CheckUniqueness", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property Chile As String
        Get
            Return ResourceManager.GetString("Chile", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property China As String
        Get
            Return ResourceManager.GetString("China", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property Circular As String
        Get
            Return ResourceManager.GetString("Circular", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property CityColon As String
        Get
            Return ResourceManager.GetString("CityColon", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property Classic As String
        Get
            Return ResourceManager.GetString("Classic", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property CleanWhite As String
        Get
            Return ResourceManager.GetString("CleanWhite", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property Clear As String
        Get
            Return ResourceManager.GetString("Clear", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property ClearColumns As String
        Get
            Return ResourceManager.GetString("ClearColumns", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property ClearFilters As String
        Get
            Return ResourceManager.GetString("ClearFilters", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property ClearQuery As String
        Get
            Return ResourceManager.GetString("ClearQuery", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property ClearSelection As String
        Get
            Return ResourceManager.GetString("ClearSelection", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property ClearValue As String
        Get
            Return ResourceManager.GetString("ClearValue", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property Close As String
        Get
            Return ResourceManager.GetString("Close", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property CloseAll As String
        Get
            Return ResourceManager.GetString("CloseAll", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property CloseAllButThis As String
        Get
            Return ResourceManager.GetString("CloseAllButThis", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property CloseAllFolders As String
        Get
            Return ResourceManager.GetString("CloseAllFolders", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property CloseAllSaved As String
        Get
            Return ResourceManager.GetString("CloseAllSaved", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property CloseAllTemporals As String
        Get
            Return ResourceManager.GetString("CloseAllTemporals", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property CloseOtherFolders As String
        Get
            Return ResourceManager.GetString("CloseOtherFolders", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property CloseWindowWhenExecutionFinished As String
        Get
            Return ResourceManager.GetString("CloseWindowWhenExecutionFinished", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property Collapse As String
        Get
            Return ResourceManager.GetString("Collapse", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property CollapseAll As String
        Get
            Return ResourceManager.GetString("CollapseAll", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property CollapseChildren As String
        Get
            Return ResourceManager.GetString("CollapseChildren", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property CollectionAlreadyBeingUpdatedExceptionMessage As String
        Get
            Return ResourceManager.GetString("CollectionAlreadyBeingUpdatedExceptionMessage", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property Colombia As String
        Get
            Return ResourceManager.GetString("Colombia", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property ColorPalette As String
        Get
            Return ResourceManager.GetString("ColorPalette", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property Colors As String
        Get
            Return ResourceManager.GetString("Colors", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property Column As String
        Get
            Return ResourceManager.GetString("Column", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property ColumnColonParameter As String
        Get
            Return ResourceManager.GetString("ColumnColonParameter", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property ColumnCountColonParameter As String
        Get
            Return ResourceManager.GetString("ColumnCountColonParameter", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property ColumnFilter As String
        Get
            Return ResourceManager.GetString("ColumnFilter", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property ColumnFilterType As String
        Get
            Return ResourceManager.GetString("ColumnFilterType", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property ColumnProperties As String
        Get
            Return ResourceManager.GetString("ColumnProperties", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property Columns As String
        Get
            Return ResourceManager.GetString("Columns", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property ColumnSubtotalLocation As String
        Get
            Return ResourceManager.GetString("ColumnSubtotalLocation", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property CompanyColon As String
        Get
            Return ResourceManager.GetString("CompanyColon", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property CompatibleFiles As String
        Get
            Return ResourceManager.GetString("CompatibleFiles", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property CompleteWeek As String
        Get
            Return ResourceManager.GetString("CompleteWeek", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property CompressingParameter As String
        Get
            Return ResourceManager.GetString("CompressingParameter", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property ComputerConnection As String
        Get
            Return ResourceManager.GetString("ComputerConnection", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property ComputerConnectionColonParameter As String
        Get
            Return ResourceManager.GetString("ComputerConnectionColonParameter", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property ComputerConnections As String
        Get
            Return ResourceManager.GetString("ComputerConnections", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property ComputerNameColon As String
        Get
            Return ResourceManager.GetString("ComputerNameColon", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property ConditionalFormating As String
        Get
            Return ResourceManager.GetString("ConditionalFormating", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property ConditionIsMetActionsWillBeExecuted As String
        Get
            Return ResourceManager.GetString("ConditionIsMetActionsWillBeExecuted", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property ConditionNotMet As String
        Get
            Return ResourceManager.GetString("ConditionNotMet", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property Configuration As String
        Get
            Return ResourceManager.GetString("Configuration", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property ConfigurationFolder As String
        Get
            Return ResourceManager.GetString("ConfigurationFolder", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property ConfigurationFolderColon As String
        Get
            Return ResourceManager.GetString("ConfigurationFolderColon", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property ConfigurationFolderContainsComputerConnectionsAndOtherInformation As String
        Get
            Return ResourceManager.GetString("ConfigurationFolderContainsComputerConnectionsAndOtherInformation", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property ConfigureConnection As String
        Get
            Return ResourceManager.GetString("ConfigureConnection", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property ConfigureCredentials As String
        Get
            Return ResourceManager.GetString("ConfigureCredentials", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property ConfigureOrderBy As String
        Get
            Return ResourceManager.GetString("ConfigureOrderBy", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property ConfigureParameters As String
        Get
            Return ResourceManager.GetString("ConfigureParameters", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property ConfigureProxyServer As String
        Get
            Return ResourceManager.GetString("ConfigureProxyServer", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property ConfigureTop As String
        Get
            Return ResourceManager.GetString("ConfigureTop", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property ConfirmPasswordColon As String
        Get
            Return ResourceManager.GetString("ConfirmPasswordColon", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property Connection As String
        Get
            Return ResourceManager.GetString("Connection", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property ConnectionColon As String
        Get
            Return ResourceManager.GetString("ConnectionColon", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property ConnectionName As String
        Get
            Return ResourceManager.GetString("ConnectionName", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property ConnectionNotSpecified As String
        Get
            Return ResourceManager.GetString("ConnectionNotSpecified", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property ConnectionsColon As String
        Get
            Return ResourceManager.GetString("ConnectionsColon", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property ConnectionString As String
        Get
            Return ResourceManager.GetString("ConnectionString", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property ConnectionStringColon As String
        Get
            Return ResourceManager.GetString("ConnectionStringColon", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property ConnectionToTheDatabase As String
        Get
            Return ResourceManager.GetString("ConnectionToTheDatabase", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property ConsoleOutputColon As String
        Get
            Return ResourceManager.GetString("ConsoleOutputColon", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property ContactColonParameter As String
        Get
            Return ResourceManager.GetString("ContactColonParameter", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property ContactPersonColon As String
        Get
            Return ResourceManager.GetString("ContactPersonColon", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property Contains As String
        Get
            Return ResourceManager.GetString("Contains", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property ContainsNulls As String
        Get
            Return ResourceManager.GetString("ContainsNulls", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property ContainsUniqueValues As String
        Get
            Return ResourceManager.GetString("ContainsUniqueValues", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property Content As String
        Get
            Return ResourceManager.GetString("Content", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property ContentColon As String
        Get
            Return ResourceManager.GetString("ContentColon", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property ConvertIntoIndicators As String
        Get
            Return ResourceManager.GetString("ConvertIntoIndicators", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property ConvertIntoKey As String
        Get
            Return ResourceManager.GetString("ConvertIntoKey", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property ConvertToIndicator As String
        Get
            Return ResourceManager.GetString("ConvertToIndicator", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property ConvertToWebFolder As String
        Get
            Return ResourceManager.GetString("ConvertToWebFolder", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property Coordinates As String
        Get
            Return ResourceManager.GetString("Coordinates", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property CopiedParameterIntoParameter As String
        Get
            Return ResourceManager.GetString("CopiedParameterIntoParameter", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property Copy As String
        Get
            Return ResourceManager.GetString("Copy", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property CopyAllTablesNames As String
        Get
            Return ResourceManager.GetString("CopyAllTablesNames", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property CopyAsImage As String
        Get
            Return ResourceManager.GetString("CopyAsImage", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property CopyAsService As String
        Get
            Return ResourceManager.GetString("CopyAsService", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property CopyAsTable As String
        Get
            Return ResourceManager.GetString("CopyAsTable", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property CopyAsText As String
        Get
            Return ResourceManager.GetString("CopyAsText", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property CopyCell As String
        Get
            Return ResourceManager.GetString("CopyCell", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property CopyCommand As String
        Get
            Return ResourceManager.GetString("CopyCommand", resourceCulture)
        End Get
    End Property

End Class
End Namespace
