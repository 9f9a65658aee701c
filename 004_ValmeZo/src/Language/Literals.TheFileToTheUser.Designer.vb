Option Strict Off
Option Explicit On

Imports System

Namespace Language
Partial Public Class Literals
    
    '''<summary>
    '''      Looks up a localized string similar to The file name already matches the default name..
    '''</summary>
    Public Shared ReadOnly Property TheFileNameAlreadyMatchesTheDefaultName() As String
        Get
            Return ResourceManager.GetString("TheFileNameAlreadyMatchesTheDefaultName", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''      Looks up a localized string similar to The file no longer exists..
    '''</summary>
    Public Shared ReadOnly Property TheFileNoLongerExists() As String
        Get
            Return ResourceManager.GetString("TheFileNoLongerExists", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''      Looks up a localized string similar to The file (parameter between parentheses) is not within the base folder ({0}) specified in the settings..
    '''</summary>
    Public Shared ReadOnly Property TheFileNotWithinBaseFolderParameterBetweenParentheses() As String
        Get
            Return ResourceManager.GetString("TheFileNotWithinBaseFolderParameterBetweenParentheses", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''      Looks up a localized string similar to The file &quot;parameter&quot; contains errors that prevent it from being saved. Do you want to close without saving?.
    '''</summary>
    Public Shared ReadOnly Property TheFileParameterBetweenQuotesContainsErrorsThatPreventSavingAskCloseWithoutSaving() As String
        Get
            Return ResourceManager.GetString("TheFileParameterBetweenQuotesContainsErrorsThatPreventSavingAskCloseWithoutSaving", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''      Looks up a localized string similar to The file &quot;parameter&quot; contains syntax errors, correct them before saving..
    '''</summary>
    Public Shared ReadOnly Property TheFileParameterBetweenQuotesContainsSyntaxErrors() As String
        Get
            Return ResourceManager.GetString("TheFileParameterBetweenQuotesContainsSyntaxErrors", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''      Looks up a localized string similar to The &quot;parameter&quot; file does not exist..
    '''</summary>
    Public Shared ReadOnly Property TheFileParameterBetweenQuotesDoesNotExists() As String
        Get
            Return ResourceManager.GetString("TheFileParameterBetweenQuotesDoesNotExists", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''      Looks up a localized string similar to The &quot;parameter&quot; file has been modified from another application, do you want to reload the file?.
    '''</summary>
    Public Shared ReadOnly Property TheFileParameterBetweenQuotesHasBeenModifiedFromAnotherApplicationAskWantReloadFile() As String
        Get
            Return ResourceManager.GetString("TheFileParameterBetweenQuotesHasBeenModifiedFromAnotherApplicationAskWantReloadFile", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''      Looks up a localized string similar to The file &quot;parameter&quot; is open, close it before overwriting it..
    '''</summary>
    Public Shared ReadOnly Property TheFileParameterBetweenQuotesIsOpenCloseItBeforeOverwriteIt() As String
        Get
            Return ResourceManager.GetString("TheFileParameterBetweenQuotesIsOpenCloseItBeforeOverwriteIt", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''      Looks up a localized string similar to The File property must be specified..
    '''</summary>
    Public Shared ReadOnly Property TheFilePropertyMustBeSpecified() As String
        Get
            Return ResourceManager.GetString("TheFilePropertyMustBeSpecified", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''      Looks up a localized string similar to The folder.
    '''</summary>
    Public Shared ReadOnly Property TheFolderLowerCase() As String
        Get
            Return ResourceManager.GetString("TheFolderLowerCase", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''      Looks up a localized string similar to The &quot;parameter&quot; directory already exists..
    '''</summary>
    Public Shared ReadOnly Property TheFolderParameterBetweenQuotesAlreadyExists() As String
        Get
            Return ResourceManager.GetString("TheFolderParameterBetweenQuotesAlreadyExists", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''      Looks up a localized string similar to The directory parameter between quotes does not exist..
    '''</summary>
    Public Shared ReadOnly Property TheFolderParameterBetweenQuotesDoesNotExist() As String
        Get
            Return ResourceManager.GetString("TheFolderParameterBetweenQuotesDoesNotExist", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''      Looks up a localized string similar to The following files have been restored:.
    '''</summary>
    Public Shared ReadOnly Property TheFollowingFilesHaveBeenRestoredColonParameter() As String
        Get
            Return ResourceManager.GetString("TheFollowingFilesHaveBeenRestoredColonParameter", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''      Looks up a localized string similar to The following parameter files have cross dependencies:.
    '''</summary>
    Public Shared ReadOnly Property TheFollowingParameterFilesHaveCrossDependenciesColon() As String
        Get
            Return ResourceManager.GetString("TheFollowingParameterFilesHaveCrossDependenciesColon", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''      Looks up a localized string similar to The following queries need a key since they contain sub-queries:.
    '''</summary>
    Public Shared ReadOnly Property TheFollowingQueriesNeedAKeySinceContainSubQueries() As String
        Get
            Return ResourceManager.GetString("TheFollowingQueriesNeedAKeySinceContainSubQueries", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''      Looks up a localized string similar to The following tables are outdated:.
    '''</summary>
    Public Shared ReadOnly Property TheFollowingTablesAreOutdatedColonParameter() As String
        Get
            Return ResourceManager.GetString("TheFollowingTablesAreOutdatedColonParameter", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''      Looks up a localized string similar to The foreign key &quot;parameter&quot; has been changed:.
    '''</summary>
    Public Shared ReadOnly Property TheForeignKeyParameterBetweenQuotesHasChangedColonParameter() As String
        Get
            Return ResourceManager.GetString("TheForeignKeyParameterBetweenQuotesHasChangedColonParameter", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''      Looks up a localized string similar to The foreign key &apos;parameter&apos; no longer exists.
    '''</summary>
    Public Shared ReadOnly Property TheForeignKeyParameterBetweenQuotesNoLongerExists() As String
        Get
            Return ResourceManager.GetString("TheForeignKeyParameterBetweenQuotesNoLongerExists", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''      Looks up a localized string similar to The foreign keys are not completely in sync..
    '''</summary>
    Public Shared ReadOnly Property TheForeignKeysAreNotCompletelyInSynchronized() As String
        Get
            Return ResourceManager.GetString("TheForeignKeysAreNotCompletelyInSynchronized", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''      Looks up a localized string similar to The function has been created successfully..
    '''</summary>
    Public Shared ReadOnly Property TheFunctionHasBeenCreatedSuccessfully() As String
        Get
            Return ResourceManager.GetString("TheFunctionHasBeenCreatedSuccessfully", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''      Looks up a localized string similar to The funnel chart only supports one dimension as maximum.
    '''</summary>
    Public Shared ReadOnly Property TheFunnelChartOnlySupportsOneDimensionAsMaximum() As String
        Get
            Return ResourceManager.GetString("TheFunnelChartOnlySupportsOneDimensionAsMaximum", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''      Looks up a localized string similar to The gauge can only be represented when there is only one value..
    '''</summary>
    Public Shared ReadOnly Property TheGaugeCanOnlyBeRepresentedWhenThereIsOnlyOneValue() As String
        Get
            Return ResourceManager.GetString("TheGaugeCanOnlyBeRepresentedWhenThereIsOnlyOneValue", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''      Looks up a localized string similar to The geographic SQL is badly defined..
    '''</summary>
    Public Shared ReadOnly Property TheGeographicSqlIsBadDefined() As String
        Get
            Return ResourceManager.GetString("TheGeographicSqlIsBadDefined", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''      Looks up a localized string similar to The GitHub token must be specified..
    '''</summary>
    Public Shared ReadOnly Property TheGitHubTokenMustBeSpecified() As String
        Get
            Return ResourceManager.GetString("TheGitHubTokenMustBeSpecified", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''      Looks up a localized string similar to The host has no a valid format, the spaces and characters: : / \ | are not allowed.
    '''</summary>
    Public Shared ReadOnly Property TheHostHasNoAValidFormatTheSpacesAndCharactersColonBarAreNotAllowed() As String
        Get
            Return ResourceManager.GetString("TheHostHasNoAValidFormatTheSpacesAndCharactersColonBarAreNotAllowed", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''      Looks up a localized string similar to The Id field to link with parameter has not been specified in the catalog..
    '''</summary>
    Public Shared ReadOnly Property TheIdFieldToLinkParameterWithMapHasNotBeenSpecifiedInTheCatalog() As String
        Get
            Return ResourceManager.GetString("TheIdFieldToLinkParameterWithMapHasNotBeenSpecifiedInTheCatalog", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''      Looks up a localized string similar to The indexes are not in sync..
    '''</summary>
    Public Shared ReadOnly Property TheIndexesAreNotInSync() As String
        Get
            Return ResourceManager.GetString("TheIndexesAreNotInSync", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''      Looks up a localized string similar to The information is saved in.
    '''</summary>
    Public Shared ReadOnly Property TheInformationIsSavedIn() As String
        Get
            Return ResourceManager.GetString("TheInformationIsSavedIn", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''      Looks up a localized string similar to The item type is a visual aid to inform the nature of the dimension or indicator. It does not affect the generated queries or the data type..
    '''</summary>
    Public Shared ReadOnly Property TheItemTypeIsVisualAidToInformNatureOfDimensionOrIndicatorItDoesNotAffectGeneratedQueriesOrDataType() As String
        Get
            Return ResourceManager.GetString("TheItemTypeIsVisualAidToInformNatureOfDimensionOrIndicatorItDoesNotAffectGeneratedQueriesOrDataType", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''      Looks up a localized string similar to The job must be named..
    '''</summary>
    Public Shared ReadOnly Property TheJobMustBeNamed() As String
        Get
            Return ResourceManager.GetString("TheJobMustBeNamed", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''      Looks up a localized string similar to The Latitude field has forparameter has not been specified in the catalog..
    '''</summary>
    Public Shared ReadOnly Property TheLatitudeFieldHasForParameterHasNotBeenSpecifiedInTheCatalog() As String
        Get
            Return ResourceManager.GetString("TheLatitudeFieldHasForParameterHasNotBeenSpecifiedInTheCatalog", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''      Looks up a localized string similar to The length field for parameter has not been specified in the catalog..
    '''</summary>
    Public Shared ReadOnly Property TheLengthFieldForPArameterHasNotBeenSpecifiedInTheCatalog() As String
        Get
            Return ResourceManager.GetString("TheLengthFieldForPArameterHasNotBeenSpecifiedInTheCatalog", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''      Looks up a localized string similar to The {list} property is not of type IEnumerable..
    '''</summary>
    Public Shared ReadOnly Property TheListPropertyIsNotEnumerableType() As String
        Get
            Return ResourceManager.GetString("TheListPropertyIsNotEnumerableType", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''      Looks up a localized string similar to The location to which the link points must be specified..
    '''</summary>
    Public Shared ReadOnly Property TheLocationToWhichTheLinkPointsMustBeSpecified() As String
        Get
            Return ResourceManager.GetString("TheLocationToWhichTheLinkPointsMustBeSpecified", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''      Looks up a localized string similar to The log database does not have the expected structure..
    '''</summary>
    Public Shared ReadOnly Property TheLogDatabaseDoesNotHaveTheExpectedStructure() As String
        Get
            Return ResourceManager.GetString("TheLogDatabaseDoesNotHaveTheExpectedStructure", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''      Looks up a localized string similar to The log database is accessible and has the correct structure..
    '''</summary>
    Public Shared ReadOnly Property TheLogDatabaseIsAccessibleAndHasTheCorrectStructure() As String
        Get
            Return ResourceManager.GetString("TheLogDatabaseIsAccessibleAndHasTheCorrectStructure", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''      Looks up a localized string similar to The log has not been saved locally..
    '''</summary>
    Public Shared ReadOnly Property TheLogHasNotBeenSavedLocally() As String
        Get
            Return ResourceManager.GetString("TheLogHasNotBeenSavedLocally", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''      Looks up a localized string similar to The manufacturer of the MSI (company) between parentheses has not been informed..
    '''</summary>
    Public Shared ReadOnly Property TheManofacturerOfTheMsiCompanyBetweenParenthesesHasNotBeenInformed() As String
        Get
            Return ResourceManager.GetString("TheManofacturerOfTheMsiCompanyBetweenParenthesesHasNotBeenInformed", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''      Looks up a localized string similar to The map path for the &apos;parameter&apos; dimension has not been specified in the catalog..
    '''</summary>
    Public Shared ReadOnly Property TheMapPathForTheDimensionParameterHasNotBeenSpecifiedInTheCatalog() As String
        Get
            Return ResourceManager.GetString("TheMapPathForTheDimensionParameterHasNotBeenSpecifiedInTheCatalog", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''      Looks up a localized string similar to The MSI file has not been generated..
    '''</summary>
    Public Shared ReadOnly Property TheMsiFileHasNotBeenGenerated() As String
        Get
            Return ResourceManager.GetString("TheMsiFileHasNotBeenGenerated", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''      Looks up a localized string similar to The name must be specified..
    '''</summary>
    Public Shared ReadOnly Property TheNameMustBeSpecified() As String
        Get
            Return ResourceManager.GetString("TheNameMustBeSpecified", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''      Looks up a localized string similar to The name of the &quot;Create&quot; must be &quot;parameter&quot;.
    '''</summary>
    Public Shared ReadOnly Property TheNameOfTheCreateMustBeParameterBetweenQuotes() As String
        Get
            Return ResourceManager.GetString("TheNameOfTheCreateMustBeParameterBetweenQuotes", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''      Looks up a localized string similar to The name of the delete date column is not valid..
    '''</summary>
    Public Shared ReadOnly Property TheNameOfTheDeleteDateColumnIsNotValid() As String
        Get
            Return ResourceManager.GetString("TheNameOfTheDeleteDateColumnIsNotValid", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''      Looks up a localized string similar to The name of the end date column is not valid..
    '''</summary>
    Public Shared ReadOnly Property TheNameOfTheEndDateColumnIsNotValid() As String
        Get
            Return ResourceManager.GetString("TheNameOfTheEndDateColumnIsNotValid", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''      Looks up a localized string similar to The name of the insert date column is not valid..
    '''</summary>
    Public Shared ReadOnly Property TheNameOfTheInsertDateColumnIsNotValid() As String
        Get
            Return ResourceManager.GetString("TheNameOfTheInsertDateColumnIsNotValid", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''      Looks up a localized string similar to The name of the start date column is not valid..
    '''</summary>
    Public Shared ReadOnly Property TheNameOfTheStartDateColumnIsNotValid() As String
        Get
            Return ResourceManager.GetString("TheNameOfTheStartDateColumnIsNotValid", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''      Looks up a localized string similar to The name of the update date column is not valid..
    '''</summary>
    Public Shared ReadOnly Property TheNameOfTheUpdateDateColumnIsNotValid() As String
        Get
            Return ResourceManager.GetString("TheNameOfTheUpdateDateColumnIsNotValid", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''      Looks up a localized string similar to The names of the fields of this table have been copied into the clipboard..
    '''</summary>
    Public Shared ReadOnly Property TheNamesOfTheFieldsOfThisTableHaveBeenCopiedIntoTheClipboard() As String
        Get
            Return ResourceManager.GetString("TheNamesOfTheFieldsOfThisTableHaveBeenCopiedIntoTheClipboard", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''      Looks up a localized string similar to The names of the tables of this database have been copied into the clipboard..
    '''</summary>
    Public Shared ReadOnly Property TheNamesOfTheTablesOfThisDatabaseHaveBeenCopiedIntoTheClipboard() As String
        Get
            Return ResourceManager.GetString("TheNamesOfTheTablesOfThisDatabaseHaveBeenCopiedIntoTheClipboard", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''      Looks up a localized string similar to The names of the tables of this scheme have been copied into the clipboard..
    '''</summary>
    Public Shared ReadOnly Property TheNamesOfTheTablesOfThisSchemeHaveBeenCopiedIntoTheClipboard() As String
        Get
            Return ResourceManager.GetString("TheNamesOfTheTablesOfThisSchemeHaveBeenCopiedIntoTheClipboard", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''      Looks up a localized string similar to The name &apos;user&apos; cannot be used as a path variable. Use &apos;Login.User&apos; instead..
    '''</summary>
    Public Shared ReadOnly Property TheNameUserBetweenQuotesCannotBeUsedAsPathVariable() As String
        Get
            Return ResourceManager.GetString("TheNameUserBetweenQuotesCannotBeUsedAsPathVariable", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''      Looks up a localized string similar to The nugets Nuget.exe location has not been specified..
    '''</summary>
    Public Shared ReadOnly Property TheNugetDotExeLocationHasNotBeenSpecified() As String
        Get
            Return ResourceManager.GetString("TheNugetDotExeLocationHasNotBeenSpecified", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''      Looks up a localized string similar to The nuget package {0} does not have the expected content ({1}) and is probably not a SydadexSqlNuget (CRN property does not exist)..
    '''</summary>
    Public Shared ReadOnly Property TheNugetPackageNotHasExpectedContentParameterBetweenParentheses() As String
        Get
            Return ResourceManager.GetString("TheNugetPackageNotHasExpectedContentParameterBetweenParentheses", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''      Looks up a localized string similar to The object type &quot;parameter&quot; is not a valid source for an edge..
    '''</summary>
    Public Shared ReadOnly Property TheObjectTypeParameterBetweenQuotesNotValidSource() As String
        Get
            Return ResourceManager.GetString("TheObjectTypeParameterBetweenQuotesNotValidSource", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''      Looks up a localized string similar to The output property must be specified..
    '''</summary>
    Public Shared ReadOnly Property TheOutputPropertyMustBeSpecified() As String
        Get
            Return ResourceManager.GetString("TheOutputPropertyMustBeSpecified", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''      Looks up a localized string similar to The panel name cannot be left blank..
    '''</summary>
    Public Shared ReadOnly Property ThePanelNameCannotBeLeftBlank() As String
        Get
            Return ResourceManager.GetString("ThePanelNameCannotBeLeftBlank", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''      Looks up a localized string similar to The panel will be overwritten, do you want to continue?.
    '''</summary>
    Public Shared ReadOnly Property ThePanelWillBeOverwrittenAskWantContinue() As String
        Get
            Return ResourceManager.GetString("ThePanelWillBeOverwrittenAskWantContinue", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''      Looks up a localized string similar to The parameter &apos;parameter&apos; has not been defined in the file..
    '''</summary>
    Public Shared ReadOnly Property TheParameterParameterHasNotBeenDefined() As String
        Get
            Return ResourceManager.GetString("TheParameterParameterHasNotBeenDefined", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''      Looks up a localized string similar to The parameter parameter is catalog parameter and cannot delete.
    '''</summary>
    Public Shared ReadOnly Property TheParameterParameterIsCatalogParameterAndCannotDelete() As String
        Get
            Return ResourceManager.GetString("TheParameterParameterIsCatalogParameterAndCannotDelete", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''      Looks up a localized string similar to The parameter property {0} is not associated with any usinesstem (ElementItemId).
    '''</summary>
    Public Shared ReadOnly Property TheParameterPropertyIsNotAssociatedWithAnyusinesstem() As String
        Get
            Return ResourceManager.GetString("TheParameterPropertyIsNotAssociatedWithAnyusinesstem", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''      Looks up a localized string similar to The parameters &apos;parameters&apos; have not been defined in the file..
    '''</summary>
    Public Shared ReadOnly Property TheParametersParametersHaveNotBeenDefined() As String
        Get
            Return ResourceManager.GetString("TheParametersParametersHaveNotBeenDefined", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''      Looks up a localized string similar to The parent procedure cannot be null..
    '''</summary>
    Public Shared ReadOnly Property TheParentProcedureCannotBeNull() As String
        Get
            Return ResourceManager.GetString("TheParentProcedureCannotBeNull", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''      Looks up a localized string similar to The parent type is &apos;parameter&apos; with SydadexSql:&quot;parameter&quot;.
    '''</summary>
    Public Shared ReadOnly Property TheParentTypeIsParameterWithSydadexSqlColonParameter() As String
        Get
            Return ResourceManager.GetString("TheParentTypeIsParameterWithSydadexSqlColonParameter", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''      Looks up a localized string similar to The passwords do not match..
    '''</summary>
    Public Shared ReadOnly Property ThePasswordsDoNotMatch() As String
        Get
            Return ResourceManager.GetString("ThePasswordsDoNotMatch", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''      Looks up a localized string similar to The pivot table as maximum allows two dimensions..
    '''</summary>
    Public Shared ReadOnly Property ThePivotTableAsMaximumAllowsTwoDimensions() As String
        Get
            Return ResourceManager.GetString("ThePivotTableAsMaximumAllowsTwoDimensions", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''      Looks up a localized string similar to The pivot table needs an indicator to be represented..
    '''</summary>
    Public Shared ReadOnly Property ThePivotTableNeedsAnIndicator() As String
        Get
            Return ResourceManager.GetString("ThePivotTableNeedsAnIndicator", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''      Looks up a localized string similar to The pivot table only allows one indicator whe it is shown with two dimensions.
    '''</summary>
    Public Shared ReadOnly Property ThePivotTableOnlyAllowsOneIndicatorWheItIsShownWithTwoDimensions() As String
        Get
            Return ResourceManager.GetString("ThePivotTableOnlyAllowsOneIndicatorWheItIsShownWithTwoDimensions", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''      Looks up a localized string similar to The primary key is out of sync..
    '''</summary>
    Public Shared ReadOnly Property ThePrimaryKeyIsOutOfSync() As String
        Get
            Return ResourceManager.GetString("ThePrimaryKeyIsOutOfSync", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''      Looks up a localized string similar to The primary key of &apos;parameter&apos; is not well defined (duplicate records appear).
    '''</summary>
    Public Shared ReadOnly Property ThePrimaryKeyOfParameterBetweenQuotesIsNotWellDefinedDuplicateRecordsAppear() As String
        Get
            Return ResourceManager.GetString("ThePrimaryKeyOfParameterBetweenQuotesIsNotWellDefinedDuplicateRecordsAppear", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''      Looks up a localized string similar to The procedure does not exist..
    '''</summary>
    Public Shared ReadOnly Property TheProcedureDoesNotExist() As String
        Get
            Return ResourceManager.GetString("TheProcedureDoesNotExist", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''      Looks up a localized string similar to The procedure has been created successfully..
    '''</summary>
    Public Shared ReadOnly Property TheProcedureHasBeenCreatedSuccessfully() As String
        Get
            Return ResourceManager.GetString("TheProcedureHasBeenCreatedSuccessfully", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''      Looks up a localized string similar to The procedure &apos;parameter&apos; has not been found. Check no error in file where is defined and check that the panel element populates the variable &quot;Customer&quot; and that the procedure begins with the instruction &lt;Object Params=&quot;Customer&quot;&gt;.
    '''</summary>
    Public Shared ReadOnly Property TheProcedureParameterBetweenQuotesHasNotBeenFoundCheckNoErrorInFileWhereIsDefined() As String
        Get
            Return ResourceManager.GetString("TheProcedureParameterBetweenQuotesHasNotBeenFoundCheckNoErrorInFileWhereIsDefined", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''      Looks up a localized string similar to The procedure &apos;parameter&apos; not found. Probably has been deleted or renamed. Update one level above (...)..
    '''</summary>
    Public Shared ReadOnly Property TheProcedureParameterBetweenQuotesNotFoundProbablyHasBeenDeletedOrRenamedUpdateOneLevelAboveElipsis() As String
        Get
            Return ResourceManager.GetString("TheProcedureParameterBetweenQuotesNotFoundProbablyHasBeenDeletedOrRenamedUpdateOneLevelAboveElipsis" +
                    "", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''      Looks up a localized string similar to The process is silent and may take a few minutes depending on your connection speed..
    '''</summary>
    Public Shared ReadOnly Property TheProcessIsSilentAndMayTakeAFewMinutesDependingOnYourConnectionSpeed() As String
        Get
            Return ResourceManager.GetString("TheProcessIsSilentAndMayTakeAFewMinutesDependingOnYourConnectionSpeed", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''      Looks up a localized string similar to The Project has been modified by external application. At this time is recommended close and reopen the project..
    '''</summary>
    Public Shared ReadOnly Property TheProjectHasBeenModifiedByExternalApplicationAtThisTimeIsRecommendedCloseAndReopenProject() As String
        Get
            Return ResourceManager.GetString("TheProjectHasBeenModifiedByExternalApplicationAtThisTimeIsRecommendedCloseAndReopenProject", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''      Looks up a localized string similar to The property &quot;parameter&quot; not exists in model (parameter)..
    '''</summary>
    Public Shared ReadOnly Property ThePropertyParameterBetweenQuotesNotExistsInModelParameterBetweenParentheses() As String
        Get
            Return ResourceManager.GetString("ThePropertyParameterBetweenQuotesNotExistsInModelParameterBetweenParentheses", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''      Looks up a localized string similar to The property &quot;parameter&quot; not exists in (parameter) ViewModel: (parameter).
    '''</summary>
    Public Shared ReadOnly Property ThePropertyParameterBetweenQuotesNotExistsInParameterBetweenQuotesParenthesesViewModelColonParameterBetweenQuotes() As String
        Get
            Return ResourceManager.GetString("ThePropertyParameterBetweenQuotesNotExistsInParameterBetweenQuotesParenthesesViewModelColonParam" +
                    "eterBetweenQuotes", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''      Looks up a localized string similar to The property &apos;parameter&apos; is read only..
    '''</summary>
    Public Shared ReadOnly Property ThePropertyParameterIsReadOnly() As String
        Get
            Return ResourceManager.GetString("ThePropertyParameterIsReadOnly", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''      Looks up a localized string similar to The property parameter is read only and cannot be set by binding..
    '''</summary>
    Public Shared ReadOnly Property ThePropertyParameterIsReadOnlyAndCannotBeSetByBinding() As String
        Get
            Return ResourceManager.GetString("ThePropertyParameterIsReadOnlyAndCannotBeSetByBinding", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''      Looks up a localized string similar to The property &apos;parameter&apos; is read only and its value cannot be set externally. Check if in View XAML the &apos;NotifyPropertyChanged&apos; has been included..
    '''</summary>
    Public Shared ReadOnly Property ThePropertyParameterIsReadOnlyAndItsValueCannotBeSetExternally() As String
        Get
            Return ResourceManager.GetString("ThePropertyParameterIsReadOnlyAndItsValueCannotBeSetExternally", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''      Looks up a localized string similar to The query is empty..
    '''</summary>
    Public Shared ReadOnly Property TheQueryIsEmpty() As String
        Get
            Return ResourceManager.GetString("TheQueryIsEmpty", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''      Looks up a localized string similar to The query of datainput values is not correct (parameter).
    '''</summary>
    Public Shared ReadOnly Property TheQueryOfDatainputValuesIsNotCorrectParameter() As String
        Get
            Return ResourceManager.GetString("TheQueryOfDatainputValuesIsNotCorrectParameter", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''      Looks up a localized string similar to There are no files in &apos;stage&apos;..
    '''</summary>
    Public Shared ReadOnly Property ThereAreNoFilesInStage() As String
        Get
            Return ResourceManager.GetString("ThereAreNoFilesInStage", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''      Looks up a localized string similar to There are no old backups pending to delete..
    '''</summary>
    Public Shared ReadOnly Property ThereAreNoOldBackupsPendingToDelete() As String
        Get
            Return ResourceManager.GetString("ThereAreNoOldBackupsPendingToDelete", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''      Looks up a localized string similar to There are several records of (&apos;parameter&apos;).
    '''</summary>
    Public Shared ReadOnly Property ThereAreSeveralRecordsOfParameter() As String
        Get
            Return ResourceManager.GetString("ThereAreSeveralRecordsOfParameter", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''      Looks up a localized string similar to There are too many arguments to represent the chart..
    '''</summary>
    Public Shared ReadOnly Property ThereAreTooManyArgumentsToRepresentTheChart() As String
        Get
            Return ResourceManager.GetString("ThereAreTooManyArgumentsToRepresentTheChart", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''      Looks up a localized string similar to The record to delete or update was not found..
    '''</summary>
    Public Shared ReadOnly Property TheRecordToDeleteOrUpdateWasNotFound() As String
        Get
            Return ResourceManager.GetString("TheRecordToDeleteOrUpdateWasNotFound", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''      Looks up a localized string similar to The reference to the panel controller has been lost..
    '''</summary>
    Public Shared ReadOnly Property TheReferenceToThePanelControllerHasBeenLost() As String
        Get
            Return ResourceManager.GetString("TheReferenceToThePanelControllerHasBeenLost", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''      Looks up a localized string similar to The reference to the panel has been lost..
    '''</summary>
    Public Shared ReadOnly Property TheReferenceToThePanelHasBeenLost() As String
        Get
            Return ResourceManager.GetString("TheReferenceToThePanelHasBeenLost", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''      Looks up a localized string similar to The reference to the panel manager has been lost..
    '''</summary>
    Public Shared ReadOnly Property TheReferenceToThePanelManagerHasBeenLost() As String
        Get
            Return ResourceManager.GetString("TheReferenceToThePanelManagerHasBeenLost", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''      Looks up a localized string similar to There is an error with the query..
    '''</summary>
    Public Shared ReadOnly Property ThereIsAnErrorWithTheQuery() As String
        Get
            Return ResourceManager.GetString("ThereIsAnErrorWithTheQuery", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''      Looks up a localized string similar to There is an update available!.
    '''</summary>
    Public Shared ReadOnly Property ThereIsAnUpdateAvailable() As String
        Get
            Return ResourceManager.GetString("ThereIsAnUpdateAvailable", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''      Looks up a localized string similar to There is a problem in your installation..
    '''</summary>
    Public Shared ReadOnly Property ThereIsAProblemInYourInstallation() As String
        Get
            Return ResourceManager.GetString("ThereIsAProblemInYourInstallation", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''      Looks up a localized string similar to There is a problem with the postprocess code..
    '''</summary>
    Public Shared ReadOnly Property ThereIsAProblemWithThePostprocessCode() As String
        Get
            Return ResourceManager.GetString("ThereIsAProblemWithThePostprocessCode", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''      Looks up a localized string similar to There is a problem with the preprocess code..
    '''</summary>
    Public Shared ReadOnly Property ThereIsAProblemWithThePreprocessCode() As String
        Get
            Return ResourceManager.GetString("ThereIsAProblemWithThePreprocessCode", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''      Looks up a localized string similar to There is a report with the same GUID (parameter).
    '''</summary>
    Public Shared ReadOnly Property ThereIsAReportWithTheSameGuidOfParameter() As String
        Get
            Return ResourceManager.GetString("ThereIsAReportWithTheSameGuidOfParameter", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''      Looks up a localized string similar to There is a syntax error..
    '''</summary>
    Public Shared ReadOnly Property ThereIsASyntaxError() As String
        Get
            Return ResourceManager.GetString("ThereIsASyntaxError", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''      Looks up a localized string similar to There is no established connection at this time..
    '''</summary>
    Public Shared ReadOnly Property ThereIsNoEstablishedConnectionAtThisTime() As String
        Get
            Return ResourceManager.GetString("ThereIsNoEstablishedConnectionAtThisTime", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''      Looks up a localized string similar to There is no file pending to load..
    '''</summary>
    Public Shared ReadOnly Property ThereIsNoFilePendingToLoad() As String
        Get
            Return ResourceManager.GetString("ThereIsNoFilePendingToLoad", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''      Looks up a localized string similar to There is no formula..
    '''</summary>
    Public Shared ReadOnly Property ThereIsNoFormula() As String
        Get
            Return ResourceManager.GetString("ThereIsNoFormula", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''      Looks up a localized string similar to There is not enough data to represent a chart. Check that the joins of the query are correct..
    '''</summary>
    Public Shared ReadOnly Property ThereIsNotEnoughDataToRepresentAChart() As String
        Get
            Return ResourceManager.GetString("ThereIsNotEnoughDataToRepresentAChart", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''      Looks up a localized string similar to There is some error in the join definition..
    '''</summary>
    Public Shared ReadOnly Property ThereIsSomeErrorInTheJoinDefinition() As String
        Get
            Return ResourceManager.GetString("ThereIsSomeErrorInTheJoinDefinition", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''      Looks up a localized string similar to The release file is only updated in deployments (msi), all upper case..
    '''</summary>
    Public Shared ReadOnly Property TheReleaseFileIsOnlyUpdatedInDeployMsiAllUpperCase() As String
        Get
            Return ResourceManager.GetString("TheReleaseFileIsOnlyUpdatedInDeployMsiAllUpperCase", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''      Looks up a localized string similar to The release mode has not been set. Check config.xml file on config/version node..
    '''</summary>
    Public Shared ReadOnly Property TheReleaseModeHasNotBeenSet() As String
        Get
            Return ResourceManager.GetString("TheReleaseModeHasNotBeenSet", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''      Looks up a localized string similar to The releases file has not been modified..
    '''</summary>
    Public Shared ReadOnly Property TheReleasesFileHasNotBeenModified() As String
        Get
            Return ResourceManager.GetString("TheReleasesFileHasNotBeenModified", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''      Looks up a localized string similar to The report does not have a valid format..
    '''</summary>
    Public Shared ReadOnly Property TheReportDoesNotHaveAValidFormat() As String
        Get
            Return ResourceManager.GetString("TheReportDoesNotHaveAValidFormat", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''      Looks up a localized string similar to The reports do not use the same catalogs..
    '''</summary>
    Public Shared ReadOnly Property TheReportsDoNotUseTheSameCatalogs() As String
        Get
            Return ResourceManager.GetString("TheReportsDoNotUseTheSameCatalogs", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''      Looks up a localized string similar to The report visualization options has not been specified..
    '''</summary>
    Public Shared ReadOnly Property TheReportVisualizationOptionsHasNotBeenSpecified() As String
        Get
            Return ResourceManager.GetString("TheReportVisualizationOptionsHasNotBeenSpecified", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''      Looks up a localized string similar to The report will be imported in an unexpected place..
    '''</summary>
    Public Shared ReadOnly Property TheReportWillBeImportedInAnUnexpectedPlace() As String
        Get
            Return ResourceManager.GetString("TheReportWillBeImportedInAnUnexpectedPlace", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''      Looks up a localized string similar to The request to (parameter) was resolved with the code: &apos;parameter&apos;.
    '''</summary>
    Public Shared ReadOnly Property TheRequestToParameterBetweenParenthesesWasResolvedWithTheCodeColonParameterParameter() As String
        Get
            Return ResourceManager.GetString("TheRequestToParameterBetweenParenthesesWasResolvedWithTheCodeColonParameterParameter", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''      Looks up a localized string similar to There was an error drawing the chart: .
    '''</summary>
    Public Shared ReadOnly Property ThereWasAnErrorDrawingTheChartColon() As String
        Get
            Return ResourceManager.GetString("ThereWasAnErrorDrawingTheChartColon", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''      Looks up a localized string similar to There was an error drawing the chart labels: .
    '''</summary>
    Public Shared ReadOnly Property ThereWasAnErrorDrawingTheChartLabelsColon() As String
        Get
            Return ResourceManager.GetString("ThereWasAnErrorDrawingTheChartLabelsColon", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''      Looks up a localized string similar to There was an error during object verification..
    '''</summary>
    Public Shared ReadOnly Property ThereWasAnErrorDuringObjectVerification() As String
        Get
            Return ResourceManager.GetString("ThereWasAnErrorDuringObjectVerification", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''      Looks up a localized string similar to There was an error finalizing the chart: .
    '''</summary>
    Public Shared ReadOnly Property ThereWasAnErrorFinalizingTheChartColon() As String
        Get
            Return ResourceManager.GetString("ThereWasAnErrorFinalizingTheChartColon", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''      Looks up a localized string similar to there was an error getting the Login token.
    '''</summary>
    Public Shared ReadOnly Property ThereWasAnErrorGettingTheLoginToken() As String
        Get
            Return ResourceManager.GetString("ThereWasAnErrorGettingTheLoginToken", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''      Looks up a localized string similar to There was an error renaming the file: {0}.
    '''</summary>
    Public Shared ReadOnly Property ThereWasAnErrorRenamingTheFileColonParameter() As String
        Get
            Return ResourceManager.GetString("ThereWasAnErrorRenamingTheFileColonParameter", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''      Looks up a localized string similar to There was an error updating the chart (developers already notified)..
    '''</summary>
    Public Shared ReadOnly Property ThereWasAnErrorUpdatingTheChartDevelopersAlreadyNotified() As String
        Get
            Return ResourceManager.GetString("ThereWasAnErrorUpdatingTheChartDevelopersAlreadyNotified", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''      Looks up a localized string similar to There was a problem while registering (check internet or contact support)..
    '''</summary>
    Public Shared ReadOnly Property ThereWasAProblemWhileRegisteringCheckInternetOrContactSydadex() As String
        Get
            Return ResourceManager.GetString("ThereWasAProblemWhileRegisteringCheckInternetOrContactSydadex", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''      Looks up a localized string similar to The searched record does not exists (parameter).
    '''</summary>
    Public Shared ReadOnly Property TheSearchedRecordDoesNotExistsParameter() As String
        Get
            Return ResourceManager.GetString("TheSearchedRecordDoesNotExistsParameter", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''      Looks up a localized string similar to these columns together.
    '''</summary>
    Public Shared ReadOnly Property TheseColumnsTogether() As String
        Get
            Return ResourceManager.GetString("TheseColumnsTogether", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''      Looks up a localized string similar to The selected business element cannot be a filter..
    '''</summary>
    Public Shared ReadOnly Property TheSelectedBusinessElementCannotBeAFilter() As String
        Get
            Return ResourceManager.GetString("TheSelectedBusinessElementCannotBeAFilter", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''      Looks up a localized string similar to The selected business element must be a filter..
    '''</summary>
    Public Shared ReadOnly Property TheSelectedBusinessElementMustBeAFilter() As String
        Get
            Return ResourceManager.GetString("TheSelectedBusinessElementMustBeAFilter", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''      Looks up a localized string similar to The selected directory does not exists.
    '''</summary>
    Public Shared ReadOnly Property TheSelectedDirectoryDoesNotExists() As String
        Get
            Return ResourceManager.GetString("TheSelectedDirectoryDoesNotExists", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''      Looks up a localized string similar to The selected file does not contain any report.
    '''</summary>
    Public Shared ReadOnly Property TheSelectedFileDoesNotContainAnyReport() As String
        Get
            Return ResourceManager.GetString("TheSelectedFileDoesNotContainAnyReport", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''      Looks up a localized string similar to The selected file is the same one currently open..
    '''</summary>
    Public Shared ReadOnly Property TheSelectedFileIsTheSameOneCurrentlyOpen() As String
        Get
            Return ResourceManager.GetString("TheSelectedFileIsTheSameOneCurrentlyOpen", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''      Looks up a localized string similar to The selection must be a database table..
    '''</summary>
    Public Shared ReadOnly Property TheSelectionMustBeADatabaseTable() As String
        Get
            Return ResourceManager.GetString("TheSelectionMustBeADatabaseTable", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''      Looks up a localized string similar to The server is working correctly..
    '''</summary>
    Public Shared ReadOnly Property TheServerIsWorkingCorrectly() As String
        Get
            Return ResourceManager.GetString("TheServerIsWorkingCorrectly", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''      Looks up a localized string similar to The sheet &apos;parameter&apos; has already been initialized!.
    '''</summary>
    Public Shared ReadOnly Property TheSheetParameterHasAlreadyBeenInitialized() As String
        Get
            Return ResourceManager.GetString("TheSheetParameterHasAlreadyBeenInitialized", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''      Looks up a localized string similar to The source Excel file does not exist.
    '''</summary>
    Public Shared ReadOnly Property TheSourceExcelFileNotExists() As String
        Get
            Return ResourceManager.GetString("TheSourceExcelFileNotExists", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''      Looks up a localized string similar to The source table and destination table fields must be filled both or empty both..
    '''</summary>
    Public Shared ReadOnly Property TheSourceTableAndDestinationTableFieldsMustBeFilledBothOrEmptyBoth() As String
        Get
            Return ResourceManager.GetString("TheSourceTableAndDestinationTableFieldsMustBeFilledBothOrEmptyBoth", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''      Looks up a localized string similar to The specfied directory does not exists ({0}).
    '''</summary>
    Public Shared ReadOnly Property TheSpecfiedDirectoryDoesNotExistsParameterBetweenParentheses() As String
        Get
            Return ResourceManager.GetString("TheSpecfiedDirectoryDoesNotExistsParameterBetweenParentheses", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''      Looks up a localized string similar to The specified directory does exists.
    '''</summary>
    Public Shared ReadOnly Property TheSpecifiedDirectoryDoesExists() As String
        Get
            Return ResourceManager.GetString("TheSpecifiedDirectoryDoesExists", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''      Looks up a localized string similar to The specified directory does not exists.
    '''</summary>
    Public Shared ReadOnly Property TheSpecifiedDirectoryDoesNotExists() As String
        Get
            Return ResourceManager.GetString("TheSpecifiedDirectoryDoesNotExists", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''      Looks up a localized string similar to The specified server Url is not valid. Check &apos;ServerUrl&apos; in the configuration file..
    '''</summary>
    Public Shared ReadOnly Property TheSpecifiedServerUrlIsNotValid() As String
        Get
            Return ResourceManager.GetString("TheSpecifiedServerUrlIsNotValid", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''      Looks up a localized string similar to The SQL statement is correct..
    '''</summary>
    Public Shared ReadOnly Property TheSQLStatementIsCorrect() As String
        Get
            Return ResourceManager.GetString("TheSQLStatementIsCorrect", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''      Looks up a localized string similar to The structure of the table (parameter between parentheses) has been updated!!!.
    '''</summary>
    Public Shared ReadOnly Property TheStructureOfTheTableParameterBetweenParenthesesHasBeenUpdated() As String
        Get
            Return ResourceManager.GetString("TheStructureOfTheTableParameterBetweenParenthesesHasBeenUpdated", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''      Looks up a localized string similar to The table has been created successfully..
    '''</summary>
    Public Shared ReadOnly Property TheTableHasBeenCreatedSuccessfully() As String
        Get
            Return ResourceManager.GetString("TheTableHasBeenCreatedSuccessfully", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''      Looks up a localized string similar to The table has the correct structure..
    '''</summary>
    Public Shared ReadOnly Property TheTableHasTheCorrectStructure() As String
        Get
            Return ResourceManager.GetString("TheTableHasTheCorrectStructure", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''      Looks up a localized string similar to The table is materializing .
    '''</summary>
    Public Shared ReadOnly Property TheTableIsMaterializing() As String
        Get
            Return ResourceManager.GetString("TheTableIsMaterializing", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''      Looks up a localized string similar to The table &apos;parameter&apos; is not found in any diagram..
    '''</summary>
    Public Shared ReadOnly Property TheTableParameterBetweenQuotesIsNotFoundInAnyDiagram() As String
        Get
            Return ResourceManager.GetString("TheTableParameterBetweenQuotesIsNotFoundInAnyDiagram", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''      Looks up a localized string similar to The table &apos;parameter&apos; not has records. Bulk is omited..
    '''</summary>
    Public Shared ReadOnly Property TheTableParameterBetweenQuotesNotHaveRecordsBulkIsOmited() As String
        Get
            Return ResourceManager.GetString("TheTableParameterBetweenQuotesNotHaveRecordsBulkIsOmited", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''      Looks up a localized string similar to The table structure does not correspond with the one at the database.
    '''</summary>
    Public Shared ReadOnly Property TheTableStructureDoesNotCorrespondWithTheOneAtTheDatabase() As String
        Get
            Return ResourceManager.GetString("TheTableStructureDoesNotCorrespondWithTheOneAtTheDatabase", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''      Looks up a localized string similar to The text has been copied to clipboard.
    '''</summary>
    Public Shared ReadOnly Property TheTextHasBeenCopiedToClipboard() As String
        Get
            Return ResourceManager.GetString("TheTextHasBeenCopiedToClipboard", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''      Looks up a localized string similar to The translation might be obsolete..
    '''</summary>
    Public Shared ReadOnly Property TheTranslationMightBeObsolete() As String
        Get
            Return ResourceManager.GetString("TheTranslationMightBeObsolete", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''      Looks up a localized string similar to The type (parameter between parenthesis) is not enumeration..
    '''</summary>
    Public Shared ReadOnly Property TheTypeParameterBetweenParenthesesIsNotEnumeration() As String
        Get
            Return ResourceManager.GetString("TheTypeParameterBetweenParenthesesIsNotEnumeration", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''      Looks up a localized string similar to The update has not been executed because the current installation is not correct. Check if the update.exe file exists..
    '''</summary>
    Public Shared ReadOnly Property TheUpdateHasNotBeenExecutedBecauseTheCurrentInstallationIsNotCorrectDotCheckIfTheUpdateExeFileExists() As String
        Get
            Return ResourceManager.GetString("TheUpdateHasNotBeenExecutedBecauseTheCurrentInstallationIsNotCorrectDotCheckIfTheUpdateExeFileExis" +
                    "ts", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''      Looks up a localized string similar to The update information (&lt;UPDATE&gt;) was not located!.
    '''</summary>
    Public Shared ReadOnly Property TheUpdateInformationUPDATEBetweenParenthesesWasNotLocated() As String
        Get
            Return ResourceManager.GetString("TheUpdateInformationUPDATEBetweenParenthesesWasNotLocated", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''      Looks up a localized string similar to The update search has started, if a newer version is found it will be downloaded and installed..
    '''</summary>
    Public Shared ReadOnly Property TheUpdateSearchHasStartedIfANewerVersionIsFoundItWillBeDownloadedAndInstalled() As String
        Get
            Return ResourceManager.GetString("TheUpdateSearchHasStartedIfANewerVersionIsFoundItWillBeDownloadedAndInstalled", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''      Looks up a localized string similar to The update will be installed the next time you start (parameter).
    '''</summary>
    Public Shared ReadOnly Property TheUpdateWillBeInstalledThenextTimeYouStartParameter() As String
        Get
            Return ResourceManager.GetString("TheUpdateWillBeInstalledThenextTimeYouStartParameter", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''      Looks up a localized string similar to The upgrade code has not been set. Check config.xml file on config/version node (upgrade attribute).
    '''</summary>
    Public Shared ReadOnly Property TheUpgradeCodeHasNotBeenSet() As String
        Get
            Return ResourceManager.GetString("TheUpgradeCodeHasNotBeenSet", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''      Looks up a localized string similar to The user groups cache has been cleared..
    '''</summary>
    Public Shared ReadOnly Property TheUserGroupsCacheHasBeenCleared() As String
        Get
            Return ResourceManager.GetString("TheUserGroupsCacheHasBeenCleared", resourceCulture)
        End Get
    End Property
    
End Class
End Namespace
