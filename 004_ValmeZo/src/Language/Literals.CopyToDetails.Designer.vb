Namespace Language

    Partial Public Class Literals

        Public Shared ReadOnly Property CopyCommaSeparatedFieldList() As String
            Get
                Return ResourceManager.GetString("CopyCommaSeparatedFieldList", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property CopyFieldList() As String
            Get
                Return ResourceManager.GetString("CopyFieldList", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property CopyFieldsNames() As String
            Get
                Return ResourceManager.GetString("CopyFieldsNames", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property CopyFileFullPath() As String
            Get
                Return ResourceManager.GetString("CopyFileFullPath", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property CopyFileName() As String
            Get
                Return ResourceManager.GetString("CopyFileName", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property CopyFolderPath() As String
            Get
                Return ResourceManager.GetString("CopyFolderPath", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property CopyName() As String
            Get
                Return ResourceManager.GetString("CopyName", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property CopyPanel() As String
            Get
                Return ResourceManager.GetString("CopyPanel", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property CopyResult() As String
            Get
                Return ResourceManager.GetString("CopyResult", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property CopySql() As String
            Get
                Return ResourceManager.GetString("CopySql", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property CopySuggestedCreateTable() As String
            Get
                Return ResourceManager.GetString("CopySuggestedCreateTable", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property CopyTablesNames() As String
            Get
                Return ResourceManager.GetString("CopyTablesNames", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property CopyText() As String
            Get
                Return ResourceManager.GetString("CopyText", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Correct() As String
            Get
                Return ResourceManager.GetString("Correct", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property CorrectElement() As String
            Get
                Return ResourceManager.GetString("CorrectElement", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Cosmic() As String
            Get
                Return ResourceManager.GetString("Cosmic", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property CostaRica() As String
            Get
                Return ResourceManager.GetString("CostaRica", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property CouldNotAccessToParameter() As String
            Get
                Return ResourceManager.GetString("CouldNotAccessToParameter", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property CouldNotAccessToRouteParameterBetweenQuotes() As String
            Get
                Return ResourceManager.GetString("CouldNotAccessToRouteParameterBetweenQuotes", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property CouldNotAssignValue() As String
            Get
                Return ResourceManager.GetString("CouldNotAssignValue", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property CouldNotChangeRegistryValue() As String
            Get
                Return ResourceManager.GetString("CouldNotChangeRegistryValue", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property CouldNotCheckForUpdates() As String
            Get
                Return ResourceManager.GetString("CouldNotCheckForUpdates", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property CouldNotCheckIfAnUpdateOfParameterIsAvailableAtThisTime() As String
            Get
                Return ResourceManager.GetString("CouldNotCheckIfAnUpdateOfParameterIsAvailableAtThisTime", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property CouldNotConnectMailServerCheckFieldAndRetry() As String
            Get
                Return ResourceManager.GetString("CouldNotConnectMailServerCheckFieldAndRetry", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property CouldNotCopyTheInformationToTheClipboard() As String
            Get
                Return ResourceManager.GetString("CouldNotCopyTheInformationToTheClipboard", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property CouldNotDetermineTheAssemblyNameParameterBetweenParentheses() As String
            Get
                Return ResourceManager.GetString("CouldNotDetermineTheAssemblyNameParameterBetweenParentheses", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property CouldNotDetermineTheInitialVersion() As String
            Get
                Return ResourceManager.GetString("CouldNotDetermineTheInitialVersion", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property CouldNotDownloadTheCatalogDueToAServerError() As String
            Get
                Return ResourceManager.GetString("CouldNotDownloadTheCatalogDueToAServerError", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property CouldNotExecuteActionCorrectlyMaxIterationCount() As String
            Get
                Return ResourceManager.GetString("CouldNotExecuteActionCorrectlyMaxIterationCount", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property CouldNotFindInexistentTempFile() As String
            Get
                Return ResourceManager.GetString("CouldNotFindInexistentTempFile", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property CouldNotFindTableParameterBetweenQuotesInThisWorkbook() As String
            Get
                Return ResourceManager.GetString("CouldNotFindTableParameterBetweenQuotesInThisWorkbook", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property CouldNotfindTheCatalogParameter() As String
            Get
                Return ResourceManager.GetString("CouldNotfindTheCatalogParameter", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property CouldNotFindTheCatalogParameterOnTheServer() As String
            Get
                Return ResourceManager.GetString("CouldNotFindTheCatalogParameterOnTheServer", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property CouldNotGenerateFileParameterBetweenQuotes() As String
            Get
                Return ResourceManager.GetString("CouldNotGenerateFileParameterBetweenQuotes", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property CouldNotGenerateSDLViewOfParameterBetweenQuotes() As String
            Get
                Return ResourceManager.GetString("CouldNotGenerateSDLViewOfParameterBetweenQuotes", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property CouldNotGenerateTheDashboardContent() As String
            Get
                Return ResourceManager.GetString("CouldNotGenerateTheDashboardContent", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property CouldNotGenerateTheMap() As String
            Get
                Return ResourceManager.GetString("CouldNotGenerateTheMap", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property CouldNotGetProjectInformation() As String
            Get
                Return ResourceManager.GetString("CouldNotGetProjectInformation", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property CouldNotLoadTheMapFiles() As String
            Get
                Return ResourceManager.GetString("CouldNotLoadTheMapFiles", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property CouldNotOpenCatalogParameterBetweenQuotes() As String
            Get
                Return ResourceManager.GetString("CouldNotOpenCatalogParameterBetweenQuotes", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property CouldNotOpenJobColonParameter() As String
            Get
                Return ResourceManager.GetString("CouldNotOpenJobColonParameter", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property CouldNotOpenProjectColonParameterBetweenQuotes() As String
            Get
                Return ResourceManager.GetString("CouldNotOpenProjectColonParameterBetweenQuotes", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property CouldNotOpenTheCatalogParameterBetweenQuotes() As String
            Get
                Return ResourceManager.GetString("CouldNotOpenTheCatalogParameterBetweenQuotes", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property CouldNotOpenTheCatalogParameterBetweenQuotesOnTheServerParameter() As String
            Get
                Return ResourceManager.GetString("CouldNotOpenTheCatalogParameterBetweenQuotesOnTheServerParameter", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property CouldNotOpenTheDocument() As String
            Get
                Return ResourceManager.GetString("CouldNotOpenTheDocument", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property CouldNotOpenTheDocumentParameterBetweenQuotes() As String
            Get
                Return ResourceManager.GetString("CouldNotOpenTheDocumentParameterBetweenQuotes", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property CouldNotReadTheCatalogParameterBetweenQuotes() As String
            Get
                Return ResourceManager.GetString("CouldNotReadTheCatalogParameterBetweenQuotes", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property CouldNotReestablishTheFilterThatThereWasInTheCoulumnParameter() As String
            Get
                Return ResourceManager.GetString("CouldNotReestablishTheFilterThatThereWasInTheCoulumnParameter", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property CouldNotRelateAnyTableWithThisBusinessItem() As String
            Get
                Return ResourceManager.GetString("CouldNotRelateAnyTableWithThisBusinessItem", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property CouldNotSaveFileParameterColonParameter() As String
            Get
                Return ResourceManager.GetString("CouldNotSaveFileParameterColonParameter", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property CouldNotUpdateServerInformation() As String
            Get
                Return ResourceManager.GetString("CouldNotUpdateServerInformation", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property CouldNotUpdateTheFollowingTables() As String
            Get
                Return ResourceManager.GetString("CouldNotUpdateTheFollowingTables", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property CouldNotValidateLicenseNumberMayBeProblemsWithInternetConnectionOrServerMeyNotBeOperationalAtThisTimeTryItAgainLater() As String
            Get
                Return ResourceManager.GetString("CouldNotValidateLicenseNumberMayBeProblemsWithInternetConnectionOrServerMeyNotBeOperationalA" & _
                        "tThisTimeTryItAgainLater", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Count() As String
            Get
                Return ResourceManager.GetString("Count", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property CountFemale() As String
            Get
                Return ResourceManager.GetString("CountFemale", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property CountFemaleDistinct() As String
            Get
                Return ResourceManager.GetString("CountFemaleDistinct", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property CountOfDifferentValues() As String
            Get
                Return ResourceManager.GetString("CountOfDifferentValues", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property CountryColon() As String
            Get
                Return ResourceManager.GetString("CountryColon", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property CountValues() As String
            Get
                Return ResourceManager.GetString("CountValues", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property CreateDatabase() As String
            Get
                Return ResourceManager.GetString("CreateDatabase", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property CreatedFileParameterBetweenAccents() As String
            Get
                Return ResourceManager.GetString("CreatedFileParameterBetweenAccents", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property CreateDocumentWithCatalogParameterBetweenQuotes() As String
            Get
                Return ResourceManager.GetString("CreateDocumentWithCatalogParameterBetweenQuotes", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property CreatedParameter() As String
            Get
                Return ResourceManager.GetString("CreatedParameter", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property CreateFinalFilter() As String
            Get
                Return ResourceManager.GetString("CreateFinalFilter", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property CreateForeignKey() As String
            Get
                Return ResourceManager.GetString("CreateForeignKey", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property CreateForeignKeyParameterBetweenParentheses() As String
            Get
                Return ResourceManager.GetString("CreateForeignKeyParameterBetweenParentheses", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property CreateIssueOnGithub() As String
            Get
                Return ResourceManager.GetString("CreateIssueOnGithub", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property CreateNewCatalog() As String
            Get
                Return ResourceManager.GetString("CreateNewCatalog", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property CreateNewFemale() As String
            Get
                Return ResourceManager.GetString("CreateNewFemale", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property CreateNonUniqueIndex() As String
            Get
                Return ResourceManager.GetString("CreateNonUniqueIndex", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property CreateProcedureExtendedProperties() As String
            Get
                Return ResourceManager.GetString("CreateProcedureExtendedProperties", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property CreateSnowflake() As String
            Get
                Return ResourceManager.GetString("CreateSnowflake", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property CreateSnowflakeParenthesesWithAlias() As String
            Get
                Return ResourceManager.GetString("CreateSnowflakeParenthesesWithAlias", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property CreateTables() As String
            Get
                Return ResourceManager.GetString("CreateTables", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property CreateUniqueIndex() As String
            Get
                Return ResourceManager.GetString("CreateUniqueIndex", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property CreatingMainWindow() As String
            Get
                Return ResourceManager.GetString("CreatingMainWindow", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property CreationDate() As String
            Get
                Return ResourceManager.GetString("CreationDate", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Credentials() As String
            Get
                Return ResourceManager.GetString("Credentials", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property CronoAnalysisServer() As String
            Get
                Return ResourceManager.GetString("CronoAnalysisServer", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property CronoApiServer() As String
            Get
                Return ResourceManager.GetString("CronoApiServer", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property CronoConfigurationFolder() As String
            Get
                Return ResourceManager.GetString("CronoConfigurationFolder", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property TelviZoCannotDetermineADefaultNameForThisFile() As String
            Get
                Return ResourceManager.GetString("TelviZoCannotDetermineADefaultNameForThisFile", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property TelviZoIntegratesWithCalendasToSaveLogsAndFacilitateLoadTracking() As String
            Get
                Return ResourceManager.GetString("TelviZoIntegratesWithCalendasToSaveLogsAndFacilitateLoadTracking", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property TelviZoProject() As String
            Get
                Return ResourceManager.GetString("TelviZoProject", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property CronoManual() As String
            Get
                Return ResourceManager.GetString("CronoManual", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property CronoServerConnectionHasBeenEstablished() As String
            Get
                Return ResourceManager.GetString("CronoServerConnectionHasBeenEstablished", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property CronoServerParameterHasBeenInstalledSuccessfully() As String
            Get
                Return ResourceManager.GetString("CronoServerParameterHasBeenInstalledSuccessfully", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property CronoSqlEditor() As String
            Get
                Return ResourceManager.GetString("CronoSqlEditor", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property CronoSqlExpression() As String
            Get
                Return ResourceManager.GetString("CronoSqlExpression", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property CronoUsesOpenSourceSoftwareAndThirdPartyApplications() As String
            Get
                Return ResourceManager.GetString("CronoUsesOpenSourceSoftwareAndThirdPartyApplications", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property CronoWebPage() As String
            Get
                Return ResourceManager.GetString("CronoWebPage", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property CronoWebServer() As String
            Get
                Return ResourceManager.GetString("CronoWebServer", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property CronoXmlSiteParenthesesDiscontinued() As String
            Get
                Return ResourceManager.GetString("CronoXmlSiteParenthesesDiscontinued", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property CssSelectorAbsentOrBadlyDefined() As String
            Get
                Return ResourceManager.GetString("CssSelectorAbsentOrBadlyDefined", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property CsvFiles() As String
            Get
                Return ResourceManager.GetString("CsvFiles", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Cuba() As String
            Get
                Return ResourceManager.GetString("Cuba", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Cube() As String
            Get
                Return ResourceManager.GetString("Cube", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property CubeElementProperties() As String
            Get
                Return ResourceManager.GetString("CubeElementProperties", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property CubeFolderColon() As String
            Get
                Return ResourceManager.GetString("CubeFolderColon", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property CubeGeneration() As String
            Get
                Return ResourceManager.GetString("CubeGeneration", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property CubeProperties() As String
            Get
                Return ResourceManager.GetString("CubeProperties", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Cubes() As String
            Get
                Return ResourceManager.GetString("Cubes", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property CubeWithUnknownColumnsExceptionMessage() As String
            Get
                Return ResourceManager.GetString("CubeWithUnknownColumnsExceptionMessage", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property CumulativeSum() As String
            Get
                Return ResourceManager.GetString("CumulativeSum", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property CumulativeSumPercentageBetweenParentheses() As String
            Get
                Return ResourceManager.GetString("CumulativeSumPercentageBetweenParentheses", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Currency() As String
            Get
                Return ResourceManager.GetString("Currency", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property CurrencyColon() As String
            Get
                Return ResourceManager.GetString("CurrencyColon", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property CurrentDateColon() As String
            Get
                Return ResourceManager.GetString("CurrentDateColon", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property CurrentDateExpressionColon() As String
            Get
                Return ResourceManager.GetString("CurrentDateExpressionColon", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property CurrentLocationColon() As String
            Get
                Return ResourceManager.GetString("CurrentLocationColon", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property CurrentlyItIsNotPossibleToModifyDefaultIconsOfConditionalFormatsThisConditionalFormatMustBeDeletedIntColumnParameterBetweenParenthesesInOrderToSaveThisDocument() As String
            Get
                Return ResourceManager.GetString("CurrentlyItIsNotPossibleToModifyDefaultIconsOfConditionalFormatsThisConditionalFormatMustBeD" & _
                        "eletedIntColumnParameterBetweenParenthesesInOrderToSaveThisDocument", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property CurrentlyRunningAParameterBitArchitecture() As String
            Get
                Return ResourceManager.GetString("CurrentlyRunningAParameterBitArchitecture", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property CurrentVersionColon() As String
            Get
                Return ResourceManager.GetString("CurrentVersionColon", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property CurrentVersionColonParameter() As String
            Get
                Return ResourceManager.GetString("CurrentVersionColonParameter", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Custom() As String
            Get
                Return ResourceManager.GetString("Custom", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property CustomAction() As String
            Get
                Return ResourceManager.GetString("CustomAction", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property CustomActions() As String
            Get
                Return ResourceManager.GetString("CustomActions", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property CustomActionsAllowYouToRunAJobOrAnApplicationDirectlyFromTheOptionsRibbon() As String
            Get
                Return ResourceManager.GetString("CustomActionsAllowYouToRunAJobOrAnApplicationDirectlyFromTheOptionsRibbon", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property CustomMapAttributeHasNotBeenConfigured() As String
            Get
                Return ResourceManager.GetString("CustomMapAttributeHasNotBeenConfigured", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property CustomMapColon() As String
            Get
                Return ResourceManager.GetString("CustomMapColon", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property CustomNumericFormatStrings() As String
            Get
                Return ResourceManager.GetString("CustomNumericFormatStrings", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property CustomPopupWindow() As String
            Get
                Return ResourceManager.GetString("CustomPopupWindow", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property CustomQueryOfValuesColon() As String
            Get
                Return ResourceManager.GetString("CustomQueryOfValuesColon", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property CustomSql() As String
            Get
                Return ResourceManager.GetString("CustomSql", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Cyprus() As String
            Get
                Return ResourceManager.GetString("Cyprus", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property DashboardOpeningDiscarded() As String
            Get
                Return ResourceManager.GetString("DashboardOpeningDiscarded", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Data() As String
            Get
                Return ResourceManager.GetString("Data", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Database() As String
            Get
                Return ResourceManager.GetString("Database", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property DatabaseColon() As String
            Get
                Return ResourceManager.GetString("DatabaseColon", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property DataBaseConnectionNotExistsParameter() As String
            Get
                Return ResourceManager.GetString("DataBaseConnectionNotExistsParameter", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property DatabaseParameter() As String
            Get
                Return ResourceManager.GetString("DatabaseParameter", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property DataBaseParameterBetweenQuotesHasBeenDeleted() As String
            Get
                Return ResourceManager.GetString("DataBaseParameterBetweenQuotesHasBeenDeleted", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property DataBasePatternBetweenParenthesesColon() As String
            Get
                Return ResourceManager.GetString("DataBasePatternBetweenParenthesesColon", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property DatabaseRestorationHasBeenCompleted() As String
            Get
                Return ResourceManager.GetString("DatabaseRestorationHasBeenCompleted", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property DataInput() As String
            Get
                Return ResourceManager.GetString("DataInput", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property DataInputColumn() As String
            Get
                Return ResourceManager.GetString("DataInputColumn", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property DataProfile() As String
            Get
                Return ResourceManager.GetString("DataProfile", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property DatasetLocationNotSpecified() As String
            Get
                Return ResourceManager.GetString("DatasetLocationNotSpecified", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property DatasetRead() As String
            Get
                Return ResourceManager.GetString("DatasetRead", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property DataSourceIsNotInformed() As String
            Get
                Return ResourceManager.GetString("DataSourceIsNotInformed", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property DataSourcesParentheses32bits() As String
            Get
                Return ResourceManager.GetString("DataSourcesParentheses32bits", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property DataSourcesParentheses64bits() As String
            Get
                Return ResourceManager.GetString("DataSourcesParentheses64bits", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property DataTypeColon() As String
            Get
                Return ResourceManager.GetString("DataTypeColon", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property DateAndTime() As String
            Get
                Return ResourceManager.GetString("DateAndTime", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property DatePicker() As String
            Get
                Return ResourceManager.GetString("DatePicker", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Day() As String
            Get
                Return ResourceManager.GetString("Day", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property DebugInformation() As String
            Get
                Return ResourceManager.GetString("DebugInformation", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Decompressing() As String
            Get
                Return ResourceManager.GetString("Decompressing", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property DefaultAggregationColon() As String
            Get
                Return ResourceManager.GetString("DefaultAggregationColon", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property DefaultCalculation() As String
            Get
                Return ResourceManager.GetString("DefaultCalculation", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property DefaultCatalogColon() As String
            Get
                Return ResourceManager.GetString("DefaultCatalogColon", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property DefaultColumnFilterTypeColon() As String
            Get
                Return ResourceManager.GetString("DefaultColumnFilterTypeColon", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property DefaultConnection() As String
            Get
                Return ResourceManager.GetString("DefaultConnection", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property DefaultConnectionForLoadsColon() As String
            Get
                Return ResourceManager.GetString("DefaultConnectionForLoadsColon", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property DefaultCredentials() As String
            Get
                Return ResourceManager.GetString("DefaultCredentials", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property DefaultEndDateColon() As String
            Get
                Return ResourceManager.GetString("DefaultEndDateColon", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property DefaultServer() As String
            Get
                Return ResourceManager.GetString("DefaultServer", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property DefaultTextEditor() As String
            Get
                Return ResourceManager.GetString("DefaultTextEditor", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property DefaultValue() As String
            Get
                Return ResourceManager.GetString("DefaultValue", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property DefaultValueColon() As String
            Get
                Return ResourceManager.GetString("DefaultValueColon", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Definition() As String
            Get
                Return ResourceManager.GetString("Definition", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Delete() As String
            Get
                Return ResourceManager.GetString("Delete", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property DeleteAllFemalePlural() As String
            Get
                Return ResourceManager.GetString("DeleteAllFemalePlural", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property DeleteAllMalePlural() As String
            Get
                Return ResourceManager.GetString("DeleteAllMalePlural", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property DeleteBundled() As String
            Get
                Return ResourceManager.GetString("DeleteBundled", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property DeleteBusinessElementAndReplaceItWithThisOtherInThoseReportsWhereItIsUsed() As String
            Get
                Return ResourceManager.GetString("DeleteBusinessElementAndReplaceItWithThisOtherInThoseReportsWhereItIsUsed", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property DeleteBusinessItem() As String
            Get
                Return ResourceManager.GetString("DeleteBusinessItem", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property DeleteColumn() As String
            Get
                Return ResourceManager.GetString("DeleteColumn", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property DeleteCredentials() As String
            Get
                Return ResourceManager.GetString("DeleteCredentials", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property DeleteDatabaseParenthesesDropDatabase() As String
            Get
                Return ResourceManager.GetString("DeleteDatabaseParenthesesDropDatabase", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property DeletedFileParameterBetweenAccents() As String
            Get
                Return ResourceManager.GetString("DeletedFileParameterBetweenAccents", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property DeleteDirectoryConfirmation() As String
            Get
                Return ResourceManager.GetString("DeleteDirectoryConfirmation", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property DeleteDropBetweenParentheses() As String
            Get
                Return ResourceManager.GetString("DeleteDropBetweenParentheses", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property DeleteEnvironment() As String
            Get
                Return ResourceManager.GetString("DeleteEnvironment", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property DeleteFileConfirmation() As String
            Get
                Return ResourceManager.GetString("DeleteFileConfirmation", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property DeleteFilter() As String
            Get
                Return ResourceManager.GetString("DeleteFilter", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property DeleteForeignKeyDropBetweenParentheses() As String
            Get
                Return ResourceManager.GetString("DeleteForeignKeyDropBetweenParentheses", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property DeleteHistory() As String
            Get
                Return ResourceManager.GetString("DeleteHistory", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property DeleteIndexDropBetweenParentheses() As String
            Get
                Return ResourceManager.GetString("DeleteIndexDropBetweenParentheses", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property DeleteJoin() As String
            Get
                Return ResourceManager.GetString("DeleteJoin", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property DeleteParameterColumns() As String
            Get
                Return ResourceManager.GetString("DeleteParameterColumns", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property DeleteParameterProcedures() As String
            Get
                Return ResourceManager.GetString("DeleteParameterProcedures", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property DeleteParameterRelationships() As String
            Get
                Return ResourceManager.GetString("DeleteParameterRelationships", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property DeleteParameterTables() As String
            Get
                Return ResourceManager.GetString("DeleteParameterTables", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property DeleteParenthesesParameterColumns() As String
            Get
                Return ResourceManager.GetString("DeleteParenthesesParameterColumns", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property DeleteReport() As String
            Get
                Return ResourceManager.GetString("DeleteReport", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property DeleteRow() As String
            Get
                Return ResourceManager.GetString("DeleteRow", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property DeleteRuleColonParameter() As String
            Get
                Return ResourceManager.GetString("DeleteRuleColonParameter", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property DeleteSelected() As String
            Get
                Return ResourceManager.GetString("DeleteSelected", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property DeleteSelection() As String
            Get
                Return ResourceManager.GetString("DeleteSelection", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property DeleteTableParameter() As String
            Get
                Return ResourceManager.GetString("DeleteTableParameter", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property DeleteTableParameterParenthesesAndTheAffectedFks() As String
            Get
                Return ResourceManager.GetString("DeleteTableParameterParenthesesAndTheAffectedFks", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property DeletionDateColon() As String
            Get
                Return ResourceManager.GetString("DeletionDateColon", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property DemoProject() As String
            Get
                Return ResourceManager.GetString("DemoProject", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Denied() As String
            Get
                Return ResourceManager.GetString("Denied", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Denmark() As String
            Get
                Return ResourceManager.GetString("Denmark", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Deny() As String
            Get
                Return ResourceManager.GetString("Deny", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Deploy() As String
            Get
                Return ResourceManager.GetString("Deploy", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property DeployFlow() As String
            Get
                Return ResourceManager.GetString("DeployFlow", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property DeployParameter() As String
            Get
                Return ResourceManager.GetString("DeployParameter", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property DeployProject() As String
            Get
                Return ResourceManager.GetString("DeployProject", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property DeployTableParameter() As String
            Get
                Return ResourceManager.GetString("DeployTableParameter", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Descending() As String
            Get
                Return ResourceManager.GetString("Descending", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property DescriptionColon() As String
            Get
                Return ResourceManager.GetString("DescriptionColon", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Design() As String
            Get
                Return ResourceManager.GetString("Design", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property DestinationBucketMustBeSpecified() As String
            Get
                Return ResourceManager.GetString("DestinationBucketMustBeSpecified", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property DestinationDirectoryColon() As String
            Get
                Return ResourceManager.GetString("DestinationDirectoryColon", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property DestinationTableColonParameter() As String
            Get
                Return ResourceManager.GetString("DestinationTableColonParameter", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property DestinationTableName() As String
            Get
                Return ResourceManager.GetString("DestinationTableName", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property DetailColon() As String
            Get
                Return ResourceManager.GetString("DetailColon", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Details() As String
            Get
                Return ResourceManager.GetString("Details", resourceCulture)
            End Get
        End Property
    End Class
End Namespace
