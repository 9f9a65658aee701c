Namespace Language
Partial Public Class Literals
	
	Public Shared ReadOnly Property TheUserNameMustBeEntered() As String
		Get
			Return ResourceManager.GetString("TheUserNameMustBeEntered", resourceCulture)
		End Get
	End Property
	
	Public Shared ReadOnly Property TheUsersCacheOfActiveDirectoryWhatWasValidSinceParameterHasBeenCleared() As String
		Get
			Return ResourceManager.GetString("TheUsersCacheOfActiveDirectoryWhatWasValidSinceParameterHasBeenCleared", resourceCulture)
		End Get
	End Property
	
	Public Shared ReadOnly Property TheUsesDoesNotBelongToAnyGroup() As String
		Get
			Return ResourceManager.GetString("TheUsesDoesNotBelongToAnyGroup", resourceCulture)
		End Get
	End Property
	
	Public Shared ReadOnly Property TheViewHasBeenCreatedSuccessfully() As String
		Get
			Return ResourceManager.GetString("TheViewHasBeenCreatedSuccessfully", resourceCulture)
		End Get
	End Property
	
	Public Shared ReadOnly Property TheVisualizationModeParameterHasNotBeenImplemented() As String
		Get
			Return ResourceManager.GetString("TheVisualizationModeParameterHasNotBeenImplemented", resourceCulture)
		End Get
	End Property
	
	Public Shared ReadOnly Property TheWhereClauseCannotBeEmpty() As String
		Get
			Return ResourceManager.GetString("TheWhereClauseCannotBeEmpty", resourceCulture)
		End Get
	End Property
	
	Public Shared ReadOnly Property TheWixobjFileHasNotBeenGenerated() As String
		Get
			Return ResourceManager.GetString("TheWixobjFileHasNotBeenGenerated", resourceCulture)
		End Get
	End Property
	
	Public Shared ReadOnly Property TheWxsFileHasNotBeenGenerated() As String
		Get
			Return ResourceManager.GetString("TheWxsFileHasNotBeenGenerated", resourceCulture)
		End Get
	End Property
	
	Public Shared ReadOnly Property TheYamlHeaderOfResourceHeaderNotCorrectParameterBetweenParenthesesAndSquareBrackets() As String
		Get
			Return ResourceManager.GetString("TheYamlHeaderOfResourceHeaderNotCorrectParameterBetweenParenthesesAndSquareBrackets", resourceCulture)
		End Get
	End Property
	
	Public Shared ReadOnly Property TheyAreTablesThatWillNotBeIncludedInTheQueriesForYhisIndicatorParenthesesEvenIfTheyAreCompatibleAndArePartOfSameDiagram() As String
		Get
			Return ResourceManager.GetString("TheyAreTablesThatWillNotBeIncludedInTheQueriesForYhisIndicatorParenthesesEvenIfTheyAreCompa" &
					"tibleAndArePartOfSameDiagram", resourceCulture)
		End Get
	End Property
	
	Public Shared ReadOnly Property TheZipNotContainsCompressedFolderParameterBetweenParentheses() As String
		Get
			Return ResourceManager.GetString("TheZipNotContainsCompressedFolderParameterBetweenParentheses", resourceCulture)
		End Get
	End Property
	
	Public Shared ReadOnly Property ThisActionDoesNotContainAnyPropertyThatCouldBeModified() As String
		Get
			Return ResourceManager.GetString("ThisActionDoesNotContainAnyPropertyThatCouldBeModified", resourceCulture)
		End Get
	End Property
	
	Public Shared ReadOnly Property ThisCatalogDoesNotHaveAnySnowflake() As String
		Get
			Return ResourceManager.GetString("ThisCatalogDoesNotHaveAnySnowflake", resourceCulture)
		End Get
	End Property
	
	Public Shared ReadOnly Property ThisChartCanOnlyBeConstructedFromAGrographicalDimensionAndAnIndicator() As String
		Get
			Return ResourceManager.GetString("ThisChartCanOnlyBeConstructedFromAGrographicalDimensionAndAnIndicator", resourceCulture)
		End Get
	End Property
	
	Public Shared ReadOnly Property ThisChartOnlyAllowsOneIndicator() As String
		Get
			Return ResourceManager.GetString("ThisChartOnlyAllowsOneIndicator", resourceCulture)
		End Get
	End Property
	
	Public Shared ReadOnly Property ThisChartRequiresAnIndicator() As String
		Get
			Return ResourceManager.GetString("ThisChartRequiresAnIndicator", resourceCulture)
		End Get
	End Property
	
	Public Shared ReadOnly Property ThisChartRequiresAtLeastOneDimension() As String
		Get
			Return ResourceManager.GetString("ThisChartRequiresAtLeastOneDimension", resourceCulture)
		End Get
	End Property
	
	Public Shared ReadOnly Property ThisDocumentIsProtectedWithPassword() As String
		Get
			Return ResourceManager.GetString("ThisDocumentIsProtectedWithPassword", resourceCulture)
		End Get
	End Property
	
	Public Shared ReadOnly Property ThisEntityNeedAName() As String
		Get
			Return ResourceManager.GetString("ThisEntityNeedAName", resourceCulture)
		End Get
	End Property
	
	Public Shared ReadOnly Property ThisFileTypeCannotBeEditedWithTelviZo() As String
		Get
			Return ResourceManager.GetString("ThisFileTypeCannotBeEditedWithTelviZo", resourceCulture)
		End Get
	End Property
	
	Public Shared ReadOnly Property ThisFilterAppliesAllSheets() As String
		Get
			Return ResourceManager.GetString("ThisFilterAppliesAllSheets", resourceCulture)
		End Get
	End Property
	
	Public Shared ReadOnly Property ThisFilterAppliesOnlyThisSheetColonParameter() As String
		Get
			Return ResourceManager.GetString("ThisFilterAppliesOnlyThisSheetColonParameter", resourceCulture)
		End Get
	End Property
	
	Public Shared ReadOnly Property ThisFilterAppliesToTheFollowingSheetsColonParameter() As String
		Get
			Return ResourceManager.GetString("ThisFilterAppliesToTheFollowingSheetsColonParameter", resourceCulture)
		End Get
	End Property
	
	Public Shared ReadOnly Property ThisFilterDoesNotApplyAnySheet() As String
		Get
			Return ResourceManager.GetString("ThisFilterDoesNotApplyAnySheet", resourceCulture)
		End Get
	End Property
	
	Public Shared ReadOnly Property ThisInformationIsShared() As String
		Get
			Return ResourceManager.GetString("ThisInformationIsShared", resourceCulture)
		End Get
	End Property
	
	Public Shared ReadOnly Property ThisItemIsNotTranslatedIntoParameter() As String
		Get
			Return ResourceManager.GetString("ThisItemIsNotTranslatedIntoParameter", resourceCulture)
		End Get
	End Property
	
	Public Shared ReadOnly Property ThisJobHasNoActionDefined() As String
		Get
			Return ResourceManager.GetString("ThisJobHasNoActionDefined", resourceCulture)
		End Get
	End Property
	
	Public Shared ReadOnly Property ThisJoinHasNotBeenVerified() As String
		Get
			Return ResourceManager.GetString("ThisJoinHasNotBeenVerified", resourceCulture)
		End Get
	End Property
	
	Public Shared ReadOnly Property ThisJoinHasReferentialIntegrityInDatabase() As String
		Get
			Return ResourceManager.GetString("ThisJoinHasReferentialIntegrityInDatabase", resourceCulture)
		End Get
	End Property
	
	Public Shared ReadOnly Property ThisJoinHasReferentialIntegrityInTheDatabaseItsCorrectionIsAssured() As String
		Get
			Return ResourceManager.GetString("ThisJoinHasReferentialIntegrityInTheDatabaseItsCorrectionIsAssured", resourceCulture)
		End Get
	End Property
	
	Public Shared ReadOnly Property ThisJoinIsMarkedToNotCheck() As String
		Get
			Return ResourceManager.GetString("ThisJoinIsMarkedToNotCheck", resourceCulture)
		End Get
	End Property
	
	Public Shared ReadOnly Property ThisJoinMustNotBeVerified() As String
		Get
			Return ResourceManager.GetString("ThisJoinMustNotBeVerified", resourceCulture)
		End Get
	End Property
	
	Public Shared ReadOnly Property ThisKindOfBindingIsUsedToDisplayWebsitesThisFunctionalityIsDiscontinued() As String
		Get
			Return ResourceManager.GetString("ThisKindOfBindingIsUsedToDisplayWebsitesThisFunctionalityIsDiscontinued", resourceCulture)
		End Get
	End Property
	
	Public Shared ReadOnly Property ThisKindOfBindingIsUsedToServeCatalogsAndReportsOfSydadexAnalysis() As String
		Get
			Return ResourceManager.GetString("ThisKindOfBindingIsUsedToServeCatalogsAndReportsOfSydadexAnalysis", resourceCulture)
		End Get
	End Property
	
	Public Shared ReadOnly Property ThisKindOfBindingIsUsedToServeSydadexCatalogsAndReportsForASydadexWebSite() As String
		Get
			Return ResourceManager.GetString("ThisKindOfBindingIsUsedToServeSydadexCatalogsAndReportsForASydadexWebSite", resourceCulture)
		End Get
	End Property
	
	Public Shared ReadOnly Property ThisKindOfBindingIsUsedToServeJsonApi() As String
		Get
			Return ResourceManager.GetString("ThisKindOfBindingIsUsedToServeJsonApi", resourceCulture)
		End Get
	End Property
	
	Public Shared ReadOnly Property ThisLogHasNotBeenSaved() As String
		Get
			Return ResourceManager.GetString("ThisLogHasNotBeenSaved", resourceCulture)
		End Get
	End Property
	
	Public Shared ReadOnly Property ThisMapAtMostAcceptsTwoDimensions() As String
		Get
			Return ResourceManager.GetString("ThisMapAtMostAcceptsTwoDimensions", resourceCulture)
		End Get
	End Property
	
	Public Shared ReadOnly Property ThisPanelCannotBeExportedInCardsMode() As String
		Get
			Return ResourceManager.GetString("ThisPanelCannotBeExportedInCardsMode", resourceCulture)
		End Get
	End Property
	
	Public Shared ReadOnly Property ThisRecordBelongsAnotherDatabase() As String
		Get
			Return ResourceManager.GetString("ThisRecordBelongsAnotherDatabase", resourceCulture)
		End Get
	End Property
	
	Public Shared ReadOnly Property ThisReportDoesNotHasCatalogSpecifyTheCatalogInOrderToUseTheReport() As String
		Get
			Return ResourceManager.GetString("ThisReportDoesNotHasCatalogSpecifyTheCatalogInOrderToUseTheReport", resourceCulture)
		End Get
	End Property
	
	Public Shared ReadOnly Property ThisSettingOnlyAffectsLocalOperationWhenTheCatalogIsAccessedFromSydadexServerTheAuthenticationModeIsDefinedInServerConfiguration() As String
		Get
			Return ResourceManager.GetString("ThisSettingOnlyAffectsLocalOperationWhenTheCatalogIsAccessedFromSydadexServerTheAuthenticat" &
					"ionModeIsDefinedInServerConfiguration", resourceCulture)
		End Get
	End Property
	
	Public Shared ReadOnly Property ThisStatisticsWindowCanHelpYouDetectCandidateFieldsToFormPrimaryKeyOrUniqueRestriction() As String
		Get
			Return ResourceManager.GetString("ThisStatisticsWindowCanHelpYouDetectCandidateFieldsToFormPrimaryKeyOrUniqueRestriction", resourceCulture)
		End Get
	End Property
	
	Public Shared ReadOnly Property ThisTypeNotInheritDatabase() As String
		Get
			Return ResourceManager.GetString("ThisTypeNotInheritDatabase", resourceCulture)
		End Get
	End Property
	
	Public Shared ReadOnly Property ThisVersionIsTooOldConsultWithYourSystemAdministratorToInstallANewerVersionOfSydadex() As String
		Get
			Return ResourceManager.GetString("ThisVersionIsTooOldConsultWithYourSystemAdministratorToInstallANewerVersionOfSydadex", resourceCulture)
		End Get
	End Property
	
	Public Shared ReadOnly Property ThisVersionOfSydadexAnalysisIsTooOldToConnectToThisServer() As String
		Get
			Return ResourceManager.GetString("ThisVersionOfSydadexAnalysisIsTooOldToConnectToThisServer", resourceCulture)
		End Get
	End Property
	
	Public Shared ReadOnly Property ThisVersionWillExpireOnParameterYouShouldUpdateTheProductToAvoidServiceInterruption() As String
		Get
			Return ResourceManager.GetString("ThisVersionWillExpireOnParameterYouShouldUpdateTheProductToAvoidServiceInterruption", resourceCulture)
		End Get
	End Property
	
	Public Shared ReadOnly Property ThisViewCannotBeRepresentedBecauseIndicatorReturnsNonNumericalData() As String
		Get
			Return ResourceManager.GetString("ThisViewCannotBeRepresentedBecauseIndicatorReturnsNonNumericalData", resourceCulture)
		End Get
	End Property
	
	Public Shared ReadOnly Property TIFFImage() As String
		Get
			Return ResourceManager.GetString("TIFFImage", resourceCulture)
		End Get
	End Property
	
	Public Shared ReadOnly Property Time() As String
		Get
			Return ResourceManager.GetString("Time", resourceCulture)
		End Get
	End Property
	
	Public Shared ReadOnly Property TimeElapsedColon() As String
		Get
			Return ResourceManager.GetString("TimeElapsedColon", resourceCulture)
		End Get
	End Property
	
	Public Shared ReadOnly Property Timeline() As String
		Get
			Return ResourceManager.GetString("Timeline", resourceCulture)
		End Get
	End Property
	
	Public Shared ReadOnly Property TimeTable() As String
		Get
			Return ResourceManager.GetString("TimeTable", resourceCulture)
		End Get
	End Property
	
	Public Shared ReadOnly Property TimeTableFieldsOrderUsageInformation() As String
		Get
			Return ResourceManager.GetString("TimeTableFieldsOrderUsageInformation", resourceCulture)
		End Get
	End Property
	
	Public Shared ReadOnly Property TimeTableUsageInformation() As String
		Get
			Return ResourceManager.GetString("TimeTableUsageInformation", resourceCulture)
		End Get
	End Property
	
	Public Shared ReadOnly Property TitleBetweenHyphensExecutionUpperCase() As String
		Get
			Return ResourceManager.GetString("TitleBetweenHyphensExecutionUpperCase", resourceCulture)
		End Get
	End Property
	
	Public Shared ReadOnly Property TitleColon() As String
		Get
			Return ResourceManager.GetString("TitleColon", resourceCulture)
		End Get
	End Property
	
	Public Shared ReadOnly Property TmpFiles() As String
		Get
			Return ResourceManager.GetString("TmpFiles", resourceCulture)
		End Get
	End Property
	
	Public Shared ReadOnly Property ToDocumentCatalogMustEstablishTheLocationOfDocumentationFilesFromCatalogProperties() As String
		Get
			Return ResourceManager.GetString("ToDocumentCatalogMustEstablishTheLocationOfDocumentationFilesFromCatalogProperties", resourceCulture)
		End Get
	End Property
	
	Public Shared ReadOnly Property ToGenerateTheGanttChartItIsNecessaryToIdentifyTheMeaningOfTheQueryColumns() As String
		Get
			Return ResourceManager.GetString("ToGenerateTheGanttChartItIsNecessaryToIdentifyTheMeaningOfTheQueryColumns", resourceCulture)
		End Get
	End Property
	
	Public Shared ReadOnly Property ToInstallTheEvaluationVersionYouNeedALicenseNumberWithThisFormatColonXXX() As String
		Get
			Return ResourceManager.GetString("ToInstallTheEvaluationVersionYouNeedALicenseNumberWithThisFormatColonXXX", resourceCulture)
		End Get
	End Property
	
	Public Shared ReadOnly Property TokenColon() As String
		Get
			Return ResourceManager.GetString("TokenColon", resourceCulture)
		End Get
	End Property
	
	Public Shared ReadOnly Property TopColon() As String
		Get
			Return ResourceManager.GetString("TopColon", resourceCulture)
		End Get
	End Property
	
	Public Shared ReadOnly Property TotalDuration() As String
		Get
			Return ResourceManager.GetString("TotalDuration", resourceCulture)
		End Get
	End Property
	
	Public Shared ReadOnly Property TotalReadingsColonParameter() As String
		Get
			Return ResourceManager.GetString("TotalReadingsColonParameter", resourceCulture)
		End Get
	End Property
	
	Public Shared ReadOnly Property TotalReadingsFastBetweenParenthesesColonParameter() As String
		Get
			Return ResourceManager.GetString("TotalReadingsFastBetweenParenthesesColonParameter", resourceCulture)
		End Get
	End Property
	
	Public Shared ReadOnly Property TotalReadingsRereadBetweenParenthesesColonParameter() As String
		Get
			Return ResourceManager.GetString("TotalReadingsRereadBetweenParenthesesColonParameter", resourceCulture)
		End Get
	End Property
	
	Public Shared ReadOnly Property Translate() As String
		Get
			Return ResourceManager.GetString("Translate", resourceCulture)
		End Get
	End Property
	
	Public Shared ReadOnly Property TranslateAll() As String
		Get
			Return ResourceManager.GetString("TranslateAll", resourceCulture)
		End Get
	End Property
	
	Public Shared ReadOnly Property TranslatedByGoogle() As String
		Get
			Return ResourceManager.GetString("TranslatedByGoogle", resourceCulture)
		End Get
	End Property
	
	Public Shared ReadOnly Property Translation() As String
		Get
			Return ResourceManager.GetString("Translation", resourceCulture)
		End Get
	End Property
	
	Public Shared ReadOnly Property TranslationColon() As String
		Get
			Return ResourceManager.GetString("TranslationColon", resourceCulture)
		End Get
	End Property
	
	Public Shared ReadOnly Property TryToOpenTheDocumentFromTheSydadexAnalysisFileOpenMenu() As String
		Get
			Return ResourceManager.GetString("TryToOpenTheDocumentFromTheSydadexAnalysisFileOpenMenu", resourceCulture)
		End Get
	End Property
	
	Public Shared ReadOnly Property TryTranslateItemOnSavingColon() As String
		Get
			Return ResourceManager.GetString("TryTranslateItemOnSavingColon", resourceCulture)
		End Get
	End Property
	
	Public Shared ReadOnly Property Turkey() As String
		Get
			Return ResourceManager.GetString("Turkey", resourceCulture)
		End Get
	End Property
	
	Public Shared ReadOnly Property Type() As String
		Get
			Return ResourceManager.GetString("Type", resourceCulture)
		End Get
	End Property
	
	Public Shared ReadOnly Property TypeColon() As String
		Get
			Return ResourceManager.GetString("TypeColon", resourceCulture)
		End Get
	End Property
	
	Public Shared ReadOnly Property UnauthorizedAccessParameter() As String
		Get
			Return ResourceManager.GetString("UnauthorizedAccessParameter", resourceCulture)
		End Get
	End Property
	
	Public Shared ReadOnly Property UnauthorizedAccessToTheCatalog() As String
		Get
			Return ResourceManager.GetString("UnauthorizedAccessToTheCatalog", resourceCulture)
		End Get
	End Property
	
	Public Shared ReadOnly Property UndefinedCatalogInQueryExceptionMessage() As String
		Get
			Return ResourceManager.GetString("UndefinedCatalogInQueryExceptionMessage", resourceCulture)
		End Get
	End Property
	
	Public Shared ReadOnly Property UndefinedChartType() As String
		Get
			Return ResourceManager.GetString("UndefinedChartType", resourceCulture)
		End Get
	End Property
	
	Public Shared ReadOnly Property UndefinedVariableInDictionaryKeyColonParameterBetweenParentheses() As String
		Get
			Return ResourceManager.GetString("UndefinedVariableInDictionaryKeyColonParameterBetweenParentheses", resourceCulture)
		End Get
	End Property
	
	Public Shared ReadOnly Property UnexpectedError() As String
		Get
			Return ResourceManager.GetString("UnexpectedError", resourceCulture)
		End Get
	End Property
	
	Public Shared ReadOnly Property UnexpectedErrorDuringPostToCalendasParameterBetweenParentheses() As String
		Get
			Return ResourceManager.GetString("UnexpectedErrorDuringPostToCalendasParameterBetweenParentheses", resourceCulture)
		End Get
	End Property
	
	Public Shared ReadOnly Property UnexpectedErrorOccurredWhileExecutingQuery() As String
		Get
			Return ResourceManager.GetString("UnexpectedErrorOccurredWhileExecutingQuery", resourceCulture)
		End Get
	End Property
	
	Public Shared ReadOnly Property UnexpectedErrorTheCatalogOfTheQueryHasNotBeenLocated() As String
		Get
			Return ResourceManager.GetString("UnexpectedErrorTheCatalogOfTheQueryHasNotBeenLocated", resourceCulture)
		End Get
	End Property
	
	Public Shared ReadOnly Property UnexpectedProblemGeneratingThePageParameter() As String
		Get
			Return ResourceManager.GetString("UnexpectedProblemGeneratingThePageParameter", resourceCulture)
		End Get
	End Property
	
	Public Shared ReadOnly Property UnexpectedProblemSavingParameterBetweenQuotes() As String
		Get
			Return ResourceManager.GetString("UnexpectedProblemSavingParameterBetweenQuotes", resourceCulture)
		End Get
	End Property
	
	Public Shared ReadOnly Property UnexpectedSituation() As String
		Get
			Return ResourceManager.GetString("UnexpectedSituation", resourceCulture)
		End Get
	End Property
	
	Public Shared ReadOnly Property UnitedKingdom() As String
		Get
			Return ResourceManager.GetString("UnitedKingdom", resourceCulture)
		End Get
	End Property
	
	Public Shared ReadOnly Property UnitedStates() As String
		Get
			Return ResourceManager.GetString("UnitedStates", resourceCulture)
		End Get
	End Property
	
	Public Shared ReadOnly Property UnknownAction() As String
		Get
			Return ResourceManager.GetString("UnknownAction", resourceCulture)
		End Get
	End Property
	
	Public Shared ReadOnly Property UnknownActionExists() As String
		Get
			Return ResourceManager.GetString("UnknownActionExists", resourceCulture)
		End Get
	End Property
	
	Public Shared ReadOnly Property UnknownArgumentColon() As String
		Get
			Return ResourceManager.GetString("UnknownArgumentColon", resourceCulture)
		End Get
	End Property
	
	Public Shared ReadOnly Property UnknownParenthesesReleaseParameter() As String
		Get
			Return ResourceManager.GetString("UnknownParenthesesReleaseParameter", resourceCulture)
		End Get
	End Property
	
	Public Shared ReadOnly Property UnneededCallExceptionMessage() As String
		Get
			Return ResourceManager.GetString("UnneededCallExceptionMessage", resourceCulture)
		End Get
	End Property
	
	Public Shared ReadOnly Property UnrecognizedActionOrJob() As String
		Get
			Return ResourceManager.GetString("UnrecognizedActionOrJob", resourceCulture)
		End Get
	End Property
	
	Public Shared ReadOnly Property UnrecognizedTransformationType() As String
		Get
			Return ResourceManager.GetString("UnrecognizedTransformationType", resourceCulture)
		End Get
	End Property
	
	Public Shared ReadOnly Property UnregisteredProduct() As String
		Get
			Return ResourceManager.GetString("UnregisteredProduct", resourceCulture)
		End Get
	End Property
	
	Public Shared ReadOnly Property UnsupportedDataTypeColonParameter() As String
		Get
			Return ResourceManager.GetString("UnsupportedDataTypeColonParameter", resourceCulture)
		End Get
	End Property
	
	Public Shared ReadOnly Property UnzippedNUPKGIntoParameter() As String
		Get
			Return ResourceManager.GetString("UnzippedNUPKGIntoParameter", resourceCulture)
		End Get
	End Property
	
	Public Shared ReadOnly Property UnzippingFilesElipsis() As String
		Get
			Return ResourceManager.GetString("UnzippingFilesElipsis", resourceCulture)
		End Get
	End Property
	
	Public Shared ReadOnly Property Up() As String
		Get
			Return ResourceManager.GetString("Up", resourceCulture)
		End Get
	End Property
	
	Public Shared ReadOnly Property Update() As String
		Get
			Return ResourceManager.GetString("Update", resourceCulture)
		End Get
	End Property
	
	Public Shared ReadOnly Property UpdateAll() As String
		Get
			Return ResourceManager.GetString("UpdateAll", resourceCulture)
		End Get
	End Property
	
	Public Shared ReadOnly Property UpdateAlreadyDownloadedCloseAndReopenParameterToApplyChanges() As String
		Get
			Return ResourceManager.GetString("UpdateAlreadyDownloadedCloseAndReopenParameterToApplyChanges", resourceCulture)
		End Get
	End Property
	
	Public Shared ReadOnly Property UpdateAutomatically() As String
		Get
			Return ResourceManager.GetString("UpdateAutomatically", resourceCulture)
		End Get
	End Property
	
	Public Shared ReadOnly Property UpdateDateColon() As String
		Get
			Return ResourceManager.GetString("UpdateDateColon", resourceCulture)
		End Get
	End Property
	
	Public Shared ReadOnly Property UpdateDetectedColonParameter() As String
		Get
			Return ResourceManager.GetString("UpdateDetectedColonParameter", resourceCulture)
		End Get
	End Property
	
	Public Shared ReadOnly Property UpdateList() As String
		Get
			Return ResourceManager.GetString("UpdateList", resourceCulture)
		End Get
	End Property
	
	Public Shared ReadOnly Property UpdateListOfValues() As String
		Get
			Return ResourceManager.GetString("UpdateListOfValues", resourceCulture)
		End Get
	End Property
	
	Public Shared ReadOnly Property UpdateNow() As String
		Get
			Return ResourceManager.GetString("UpdateNow", resourceCulture)
		End Get
	End Property
	
	Public Shared ReadOnly Property UpdateQuery() As String
		Get
			Return ResourceManager.GetString("UpdateQuery", resourceCulture)
		End Get
	End Property
	
	Public Shared ReadOnly Property UpdateReport() As String
		Get
			Return ResourceManager.GetString("UpdateReport", resourceCulture)
		End Get
	End Property
	
	Public Shared ReadOnly Property UpdateRuleColonParameter() As String
		Get
			Return ResourceManager.GetString("UpdateRuleColonParameter", resourceCulture)
		End Get
	End Property
	
	Public Shared ReadOnly Property Updates() As String
		Get
			Return ResourceManager.GetString("Updates", resourceCulture)
		End Get
	End Property
	
	Public Shared ReadOnly Property UpdateStarts() As String
		Get
			Return ResourceManager.GetString("UpdateStarts", resourceCulture)
		End Get
	End Property
	
	Public Shared ReadOnly Property UpdateTables() As String
		Get
			Return ResourceManager.GetString("UpdateTables", resourceCulture)
		End Get
	End Property
	
	Public Shared ReadOnly Property UpdatingColonParameterParameter() As String
		Get
			Return ResourceManager.GetString("UpdatingColonParameterParameter", resourceCulture)
		End Get
	End Property
	
	Public Shared ReadOnly Property UpdatingEllipsis() As String
		Get
			Return ResourceManager.GetString("UpdatingEllipsis", resourceCulture)
		End Get
	End Property
	
	Public Shared ReadOnly Property UploadCompleted() As String
		Get
			Return ResourceManager.GetString("UploadCompleted", resourceCulture)
		End Get
	End Property
	
	Public Shared ReadOnly Property UploadOfParameterFilesStarts() As String
		Get
			Return ResourceManager.GetString("UploadOfParameterFilesStarts", resourceCulture)
		End Get
	End Property
	
	Public Shared ReadOnly Property UploadToParameterInThePathParameterBetweenParenthesesStartsParenthesesParameterKb() As String
		Get
			Return ResourceManager.GetString("UploadToParameterInThePathParameterBetweenParenthesesStartsParenthesesParameterKb", resourceCulture)
		End Get
	End Property
	
	Public Shared ReadOnly Property UploadToParameterOfParameterBetweenParenthesesStartsParenthesesParameterKb() As String
		Get
			Return ResourceManager.GetString("UploadToParameterOfParameterBetweenParenthesesStartsParenthesesParameterKb", resourceCulture)
		End Get
	End Property
	
	Public Shared ReadOnly Property UrlAddressColon() As String
		Get
			Return ResourceManager.GetString("UrlAddressColon", resourceCulture)
		End Get
	End Property
	
	Public Shared ReadOnly Property UrlColon() As String
		Get
			Return ResourceManager.GetString("UrlColon", resourceCulture)
		End Get
	End Property
	
	Public Shared ReadOnly Property UrlIncorrectFormatParameterBetweenQuotes() As String
		Get
			Return ResourceManager.GetString("UrlIncorrectFormatParameterBetweenQuotes", resourceCulture)
		End Get
	End Property
	
	Public Shared ReadOnly Property UrlNotRecognizedAsAwsS3ValidAddressParameterBetweenParentheses() As String
		Get
			Return ResourceManager.GetString("UrlNotRecognizedAsAwsS3ValidAddressParameterBetweenParentheses", resourceCulture)
		End Get
	End Property
	
	Public Shared ReadOnly Property Uruguay() As String
		Get
			Return ResourceManager.GetString("Uruguay", resourceCulture)
		End Get
	End Property
	
	Public Shared ReadOnly Property UsageModeColonParameterCommand() As String
		Get
			Return ResourceManager.GetString("UsageModeColonParameterCommand", resourceCulture)
		End Get
	End Property
	
	Public Shared ReadOnly Property UseCustomSmtpServer() As String
		Get
			Return ResourceManager.GetString("UseCustomSmtpServer", resourceCulture)
		End Get
	End Property
	
	Public Shared ReadOnly Property UseHttpsRedirection() As String
		Get
			Return ResourceManager.GetString("UseHttpsRedirection", resourceCulture)
		End Get
	End Property
	
	Public Shared ReadOnly Property User() As String
		Get
			Return ResourceManager.GetString("User", resourceCulture)
		End Get
	End Property
	
	Public Shared ReadOnly Property UserColon() As String
		Get
			Return ResourceManager.GetString("UserColon", resourceCulture)
		End Get
	End Property
	
	Public Shared ReadOnly Property UserData() As String
		Get
			Return ResourceManager.GetString("UserData", resourceCulture)
		End Get
	End Property
	
	Public Shared ReadOnly Property UserDocumentationColon() As String
		Get
			Return ResourceManager.GetString("UserDocumentationColon", resourceCulture)
		End Get
	End Property
	
	Public Shared ReadOnly Property UserItems() As String
		Get
			Return ResourceManager.GetString("UserItems", resourceCulture)
		End Get
	End Property
	
	Public Shared ReadOnly Property UsernameColon() As String
		Get
			Return ResourceManager.GetString("UsernameColon", resourceCulture)
		End Get
	End Property
	
	Public Shared ReadOnly Property UserOrGroup() As String
		Get
			Return ResourceManager.GetString("UserOrGroup", resourceCulture)
		End Get
	End Property
	
	Public Shared ReadOnly Property UserOrGroupColon() As String
		Get
			Return ResourceManager.GetString("UserOrGroupColon", resourceCulture)
		End Get
	End Property
	
	Public Shared ReadOnly Property UserParameter() As String
		Get
			Return ResourceManager.GetString("UserParameter", resourceCulture)
		End Get
	End Property
	
	Public Shared ReadOnly Property UsersAndGroups() As String
		Get
			Return ResourceManager.GetString("UsersAndGroups", resourceCulture)
		End Get
	End Property
	
	Public Shared ReadOnly Property UsersColon() As String
		Get
			Return ResourceManager.GetString("UsersColon", resourceCulture)
		End Get
	End Property
	
	Public Shared ReadOnly Property UserSelection() As String
		Get
			Return ResourceManager.GetString("UserSelection", resourceCulture)
		End Get
	End Property
	
	Public Shared ReadOnly Property UsersOfActiveDirectoryHaveNotBeenReadYet() As String
		Get
			Return ResourceManager.GetString("UsersOfActiveDirectoryHaveNotBeenReadYet", resourceCulture)
		End Get
	End Property
	
	Public Shared ReadOnly Property UsesInCatalogs() As String
		Get
			Return ResourceManager.GetString("UsesInCatalogs", resourceCulture)
		End Get
	End Property
	
	Public Shared ReadOnly Property UsesSecurityRestriction() As String
		Get
			Return ResourceManager.GetString("UsesSecurityRestriction", resourceCulture)
		End Get
	End Property
	
	Public Shared ReadOnly Property UseThisScreenToLimitNumberOfRecordsReturnedOrSetRankingBasedOnOneOfTheColumns() As String
		Get
			Return ResourceManager.GetString("UseThisScreenToLimitNumberOfRecordsReturnedOrSetRankingBasedOnOneOfTheColumns", resourceCulture)
		End Get
	End Property
	
	Public Shared ReadOnly Property ValidateLicenseNumber() As String
		Get
			Return ResourceManager.GetString("ValidateLicenseNumber", resourceCulture)
		End Get
	End Property
	
	Public Shared ReadOnly Property ValidateToken() As String
		Get
			Return ResourceManager.GetString("ValidateToken", resourceCulture)
		End Get
	End Property
	
	Public Shared ReadOnly Property ValidatingProductKeyElipsis() As String
		Get
			Return ResourceManager.GetString("ValidatingProductKeyElipsis", resourceCulture)
		End Get
	End Property
	
	Public Shared ReadOnly Property ValidProductKey() As String
		Get
			Return ResourceManager.GetString("ValidProductKey", resourceCulture)
		End Get
	End Property
	
	Public Shared ReadOnly Property Value() As String
		Get
			Return ResourceManager.GetString("Value", resourceCulture)
		End Get
	End Property
	
	Public Shared ReadOnly Property ValueColon() As String
		Get
			Return ResourceManager.GetString("ValueColon", resourceCulture)
		End Get
	End Property
	
	Public Shared ReadOnly Property ValueLowercase() As String
		Get
			Return ResourceManager.GetString("ValueLowercase", resourceCulture)
		End Get
	End Property
	
	Public Shared ReadOnly Property Values() As String
		Get
			Return ResourceManager.GetString("Values", resourceCulture)
		End Get
	End Property
	
	Public Shared ReadOnly Property ValuesLowercase() As String
		Get
			Return ResourceManager.GetString("ValuesLowercase", resourceCulture)
		End Get
	End Property
	
	Public Shared ReadOnly Property VarDotParameterVsParameter() As String
		Get
			Return ResourceManager.GetString("VarDotParameterVsParameter", resourceCulture)
		End Get
	End Property
	
	Public Shared ReadOnly Property Variable() As String
		Get
			Return ResourceManager.GetString("Variable", resourceCulture)
		End Get
	End Property
	
	Public Shared ReadOnly Property VariableNameColon() As String
		Get
			Return ResourceManager.GetString("VariableNameColon", resourceCulture)
		End Get
	End Property
	
	Public Shared ReadOnly Property VariableValueColon() As String
		Get
			Return ResourceManager.GetString("VariableValueColon", resourceCulture)
		End Get
	End Property
	
	Public Shared ReadOnly Property Venezuela() As String
		Get
			Return ResourceManager.GetString("Venezuela", resourceCulture)
		End Get
	End Property
	
	Public Shared ReadOnly Property Verification() As String
		Get
			Return ResourceManager.GetString("Verification", resourceCulture)
		End Get
	End Property
	
	Public Shared ReadOnly Property Verifications() As String
		Get
			Return ResourceManager.GetString("Verifications", resourceCulture)
		End Get
	End Property
	
	Public Shared ReadOnly Property Verify() As String
		Get
			Return ResourceManager.GetString("Verify", resourceCulture)
		End Get
	End Property
	
	Public Shared ReadOnly Property VerifyConnectionToLocalDB() As String
		Get
			Return ResourceManager.GetString("VerifyConnectionToLocalDB", resourceCulture)
		End Get
	End Property
	
	Public Shared ReadOnly Property Verifying() As String
		Get
			Return ResourceManager.GetString("Verifying", resourceCulture)
		End Get
	End Property
	
	Public Shared ReadOnly Property VerifyParameter() As String
		Get
			Return ResourceManager.GetString("VerifyParameter", resourceCulture)
		End Get
	End Property
	
	Public Shared ReadOnly Property VerifyStructureFromDatabase() As String
		Get
			Return ResourceManager.GetString("VerifyStructureFromDatabase", resourceCulture)
		End Get
	End Property
	
	Public Shared ReadOnly Property Version() As String
		Get
			Return ResourceManager.GetString("Version", resourceCulture)
		End Get
	End Property
	
	Public Shared ReadOnly Property VersionColon() As String
		Get
			Return ResourceManager.GetString("VersionColon", resourceCulture)
		End Get
	End Property
	
	Public Shared ReadOnly Property VersionColonParameter() As String
		Get
			Return ResourceManager.GetString("VersionColonParameter", resourceCulture)
		End Get
	End Property
	
	Public Shared ReadOnly Property Vertical() As String
		Get
			Return ResourceManager.GetString("Vertical", resourceCulture)
		End Get
	End Property
	
	Public Shared ReadOnly Property Verticals() As String
		Get
			Return ResourceManager.GetString("Verticals", resourceCulture)
		End Get
	End Property
	
	Public Shared ReadOnly Property View() As String
		Get
			Return ResourceManager.GetString("View", resourceCulture)
		End Get
	End Property
	
	Public Shared ReadOnly Property ViewCreation() As String
		Get
			Return ResourceManager.GetString("ViewCreation", resourceCulture)
		End Get
	End Property
	
	Public Shared ReadOnly Property ViewNameParenthesesIncludingTheSchemaColon() As String
		Get
			Return ResourceManager.GetString("ViewNameParenthesesIncludingTheSchemaColon", resourceCulture)
		End Get
	End Property
	
	Public Shared ReadOnly Property Views() As String
		Get
			Return ResourceManager.GetString("Views", resourceCulture)
		End Get
	End Property
	
	Public Shared ReadOnly Property ViewType() As String
		Get
			Return ResourceManager.GetString("ViewType", resourceCulture)
		End Get
	End Property
	
	Public Shared ReadOnly Property Visualization() As String
		Get
			Return ResourceManager.GetString("Visualization", resourceCulture)
		End Get
	End Property
	
	Public Shared ReadOnly Property VisualizationTypeColon() As String
		Get
			Return ResourceManager.GetString("VisualizationTypeColon", resourceCulture)
		End Get
	End Property
	
	Public Shared ReadOnly Property Warning() As String
		Get
			Return ResourceManager.GetString("Warning", resourceCulture)
		End Get
	End Property
	
	Public Shared ReadOnly Property WebPage() As String
		Get
			Return ResourceManager.GetString("WebPage", resourceCulture)
		End Get
	End Property
	
	Public Shared ReadOnly Property WebReport() As String
		Get
			Return ResourceManager.GetString("WebReport", resourceCulture)
		End Get
	End Property
	
	Public Shared ReadOnly Property WeCannotSaveParameterBetweenQuotesBecauseTheFileIsReadOnlyInOrderToSaveChangesSaveReportWithNewNameInDifferentLocation() As String
		Get
			Return ResourceManager.GetString("WeCannotSaveParameterBetweenQuotesBecauseTheFileIsReadOnlyInOrderToSaveChangesSaveReportWit" &
					"hNewNameInDifferentLocation", resourceCulture)
		End Get
	End Property
	
	Public Shared ReadOnly Property Week() As String
		Get
			Return ResourceManager.GetString("Week", resourceCulture)
		End Get
	End Property
	
	Public Shared ReadOnly Property WhenGroupColumnsExistsNeedTospecifyOrderColumns() As String
		Get
			Return ResourceManager.GetString("WhenGroupColumnsExistsNeedTospecifyOrderColumns", resourceCulture)
		End Get
	End Property
	
	Public Shared ReadOnly Property WhenTwoDimensionsPieChartMapsOnlySupportsOneIndicator() As String
		Get
			Return ResourceManager.GetString("WhenTwoDimensionsPieChartMapsOnlySupportsOneIndicator", resourceCulture)
		End Get
	End Property
	
	Public Shared ReadOnly Property WhereCommandIsOneOfTheFollowingColon() As String
		Get
			Return ResourceManager.GetString("WhereCommandIsOneOfTheFollowingColon", resourceCulture)
		End Get
	End Property
	
	Public Shared ReadOnly Property WhereToSave() As String
		Get
			Return ResourceManager.GetString("WhereToSave", resourceCulture)
		End Get
	End Property
	
	Public Shared ReadOnly Property WidthColon() As String
		Get
			Return ResourceManager.GetString("WidthColon", resourceCulture)
		End Get
	End Property
	
	Public Shared ReadOnly Property WindowsAuthentication() As String
		Get
			Return ResourceManager.GetString("WindowsAuthentication", resourceCulture)
		End Get
	End Property
End Class
End Namespace
