Option Strict On
Option Explicit On

Imports System

Namespace Language
    
    '''<summary>
    '''  A strongly-typed resource class, for looking up localized strings, etc.
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "17.0.0.0"),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
    Partial Public Class Literals
        
        Private Shared resourceMan As Global.System.Resources.ResourceManager
        
        Private Shared resourceCulture As Global.System.Globalization.CultureInfo
        
        <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")>  _
        Friend Sub New()
            MyBase.New
        End Sub
        
        '''<summary>
        '''  Returns the cached ResourceManager instance used by this class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Shared ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If ReferenceEquals(resourceMan, Nothing) Then
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("ValmeZo.Literals", GetType(Literals).Assembly)
                    resourceMan = temp
                End If
                Return resourceMan
            End Get
        End Property
        
        '''<summary>
        '''  Overrides the current thread's CurrentUICulture property for all
        '''  resource lookups using this strongly typed resource class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Shared Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set
                resourceCulture = value
            End Set
        End Property
        
        Public Shared ReadOnly Property _404FileNotFound() As String
            Get
                Return ResourceManager.GetString("_404FileNotFound", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property _Alias() As String
            Get
                Return ResourceManager.GetString("_Alias", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property _Boolean() As String
            Get
                Return ResourceManager.GetString("_Boolean", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property _Date() As String
            Get
                Return ResourceManager.GetString("_Date", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property _Default() As String
            Get
                Return ResourceManager.GetString("_Default", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property _Error() As String
            Get
                Return ResourceManager.GetString("_Error", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property _Function() As String
            Get
                Return ResourceManager.GetString("_Function", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property _New() As String
            Get
                Return ResourceManager.GetString("_New", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property _Object() As String
            Get
                Return ResourceManager.GetString("_Object", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property _Private() As String
            Get
                Return ResourceManager.GetString("_Private", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property _Public() As String
            Get
                Return ResourceManager.GetString("_Public", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property _ReadOnly() As String
            Get
                Return ResourceManager.GetString("_ReadOnly", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property _Select() As String
            Get
                Return ResourceManager.GetString("_Select", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property _Stop() As String
            Get
                Return ResourceManager.GetString("_Stop", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property _String() As String
            Get
                Return ResourceManager.GetString("_String", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property About() As String
            Get
                Return ResourceManager.GetString("About", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property AboutCrono() As String
            Get
                Return ResourceManager.GetString("AboutCrono", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property Above() As String
            Get
                Return ResourceManager.GetString("Above", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ACatalogHasNotBeenSetToTheEditor() As String
            Get
                Return ResourceManager.GetString("ACatalogHasNotBeenSetToTheEditor", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property Accept() As String
            Get
                Return ResourceManager.GetString("Accept", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property AcceptChanges() As String
            Get
                Return ResourceManager.GetString("AcceptChanges", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property AccessColon() As String
            Get
                Return ResourceManager.GetString("AccessColon", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property AccessKey() As String
            Get
                Return ResourceManager.GetString("AccessKey", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property AccessTypeColon() As String
            Get
                Return ResourceManager.GetString("AccessTypeColon", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property Acknowledgment() As String
            Get
                Return ResourceManager.GetString("Acknowledgment", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property AConstructorWithASingleParameterHasNotBeenFoundInEditorParameterBetweenQuotesCreateConstructorToBeAbleToCreateNewElementsOfTypeParameterBetweenQuotes() As String
            Get
                Return ResourceManager.GetString("AConstructorWithASingleParameterHasNotBeenFoundInEditorParameterBetweenQuotesCreateCo" &
                        "nstructorToBeAbleToCreateNewElementsOfTypeParameterBetweenQuotes", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property Action() As String
            Get
                Return ResourceManager.GetString("Action", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ActionCanceledByTheUser() As String
            Get
                Return ResourceManager.GetString("ActionCanceledByTheUser", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ActionExecutedSuccessfully() As String
            Get
                Return ResourceManager.GetString("ActionExecutedSuccessfully", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property Actions() As String
            Get
                Return ResourceManager.GetString("Actions", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ActionsColon() As String
            Get
                Return ResourceManager.GetString("ActionsColon", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ActionStatusColon() As String
            Get
                Return ResourceManager.GetString("ActionStatusColon", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property Activated() As String
            Get
                Return ResourceManager.GetString("Activated", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ActiveTransactions() As String
            Get
                Return ResourceManager.GetString("ActiveTransactions", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ActivityLog() As String
            Get
                Return ResourceManager.GetString("ActivityLog", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property Add() As String
            Get
                Return ResourceManager.GetString("Add", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property AddCalculatedColumn() As String
            Get
                Return ResourceManager.GetString("AddCalculatedColumn", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property AddCalculatedColumnElipsis() As String
            Get
                Return ResourceManager.GetString("AddCalculatedColumnElipsis", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property AddColumn() As String
            Get
                Return ResourceManager.GetString("AddColumn", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property AdditionalInformation() As String
            Get
                Return ResourceManager.GetString("AdditionalInformation", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property AdditionalTablesColon() As String
            Get
                Return ResourceManager.GetString("AdditionalTablesColon", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property AddressColon() As String
            Get
                Return ResourceManager.GetString("AddressColon", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property AddServerCronoExamples() As String
            Get
                Return ResourceManager.GetString("AddServerCronoExamples", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property AddWhereClause() As String
            Get
                Return ResourceManager.GetString("AddWhereClause", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ADirectoryMustBeSelected() As String
            Get
                Return ResourceManager.GetString("ADirectoryMustBeSelected", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ADivideBPercentageBetweenParentheses() As String
            Get
                Return ResourceManager.GetString("ADivideBPercentageBetweenParentheses", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ADivideBRatioBetweenParentheses() As String
            Get
                Return ResourceManager.GetString("ADivideBRatioBetweenParentheses", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property AdjustWidthAutomatically() As String
            Get
                Return ResourceManager.GetString("AdjustWidthAutomatically", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property AdvancedFilter() As String
            Get
                Return ResourceManager.GetString("AdvancedFilter", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property AdvancedFilters() As String
            Get
                Return ResourceManager.GetString("AdvancedFilters", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property AdvancedFormula() As String
            Get
                Return ResourceManager.GetString("AdvancedFormula", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property AdvancedOperators() As String
            Get
                Return ResourceManager.GetString("AdvancedOperators", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property AdvancedPluralFemale() As String
            Get
                Return ResourceManager.GetString("AdvancedPluralFemale", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property AdvancedPluralMale() As String
            Get
                Return ResourceManager.GetString("AdvancedPluralMale", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property AFileToExecuteMustBeSelected() As String
            Get
                Return ResourceManager.GetString("AFileToExecuteMustBeSelected", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property AFinalFilterIsAnAdvancedFilterThatAllowsToSelectTheRowsOfTheResultBasedOnTheValueOfTheirOwnCells() As String
            Get
                Return ResourceManager.GetString("AFinalFilterIsAnAdvancedFilterThatAllowsToSelectTheRowsOfTheResultBasedOnTheValueOfThe" &
                        "irOwnCells", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property AGenerationJobAllowsYouToAutomateTheGenerationAndEmailingOfAReportToDoThisMustBeRunWithCronoConsoleFromWindowsTaskScheduler() As String
            Get
                Return ResourceManager.GetString("AGenerationJobAllowsYouToAutomateTheGenerationAndEmailingOfAReportToDoThisMustBeRunWit" &
                        "hCronoConsoleFromWindowsTaskScheduler", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property AggregationFunctionColon() As String
            Get
                Return ResourceManager.GetString("AggregationFunctionColon", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property AliasColon() As String
            Get
                Return ResourceManager.GetString("AliasColon", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property Alignment() As String
            Get
                Return ResourceManager.GetString("Alignment", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property AlignmentColon() As String
            Get
                Return ResourceManager.GetString("AlignmentColon", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property All() As String
            Get
                Return ResourceManager.GetString("All", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property AllAccountDataCorrectlyEvaluated() As String
            Get
                Return ResourceManager.GetString("AllAccountDataCorrectlyEvaluated", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property AllBetweenParentheses() As String
            Get
                Return ResourceManager.GetString("AllBetweenParentheses", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property AllImagesAreAccesibleCheck() As String
            Get
                Return ResourceManager.GetString("AllImagesAreAccesibleCheck", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property AllJoinsHaveBeenVerifiedCorrectly() As String
            Get
                Return ResourceManager.GetString("AllJoinsHaveBeenVerifiedCorrectly", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property AllowAddRecords() As String
            Get
                Return ResourceManager.GetString("AllowAddRecords", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property AllowAnonymousAccess() As String
            Get
                Return ResourceManager.GetString("AllowAnonymousAccess", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property AllowChangeTheTableSortingParenthesesToPreventSortingByClickingColumn() As String
            Get
                Return ResourceManager.GetString("AllowChangeTheTableSortingParenthesesToPreventSortingByClickingColumn", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property AllowDELETE() As String
            Get
                Return ResourceManager.GetString("AllowDELETE", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property AllowDeleteRecords() As String
            Get
                Return ResourceManager.GetString("AllowDeleteRecords", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property AllowedMethodsColon() As String
            Get
                Return ResourceManager.GetString("AllowedMethodsColon", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property AllowFilterTheQueryResultParenthesesHidesOrShowsTheFilterIconThatAppearsLeavingTheCursorOnColumnHeader() As String
            Get
                Return ResourceManager.GetString("AllowFilterTheQueryResultParenthesesHidesOrShowsTheFilterIconThatAppearsLeavingTheCurs" &
                        "orOnColumnHeader", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property AllowGET() As String
            Get
                Return ResourceManager.GetString("AllowGET", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property AllowHorizontalZoom() As String
            Get
                Return ResourceManager.GetString("AllowHorizontalZoom", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property AllowListsOfValuesOfThisBusinessItem() As String
            Get
                Return ResourceManager.GetString("AllowListsOfValuesOfThisBusinessItem", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property AllowPOST() As String
            Get
                Return ResourceManager.GetString("AllowPOST", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property AllowPUT() As String
            Get
                Return ResourceManager.GetString("AllowPUT", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property AllowReorderTheColumnsParenthesesToPreventUnintentionalModificationOfTheQuery() As String
            Get
                Return ResourceManager.GetString("AllowReorderTheColumnsParenthesesToPreventUnintentionalModificationOfTheQuery", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property AllowSavingFilesWithSyntaxErrors() As String
            Get
                Return ResourceManager.GetString("AllowSavingFilesWithSyntaxErrors", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property AllowsDataInput() As String
            Get
                Return ResourceManager.GetString("AllowsDataInput", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property AllowVerticalZoom() As String
            Get
                Return ResourceManager.GetString("AllowVerticalZoom", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property AllRightsReserved() As String
            Get
                Return ResourceManager.GetString("AllRightsReserved", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property AllTablesAreAlreadySynchronized() As String
            Get
                Return ResourceManager.GetString("AllTablesAreAlreadySynchronized", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property AllTablesHaveBeenGeneratedCorrectly() As String
            Get
                Return ResourceManager.GetString("AllTablesHaveBeenGeneratedCorrectly", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property AllTablesHaveBeenUpdatedSuccessfully() As String
            Get
                Return ResourceManager.GetString("AllTablesHaveBeenUpdatedSuccessfully", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property AllTypesOfCronoApi() As String
            Get
                Return ResourceManager.GetString("AllTypesOfCronoApi", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property AllVerifiedCorrectly() As String
            Get
                Return ResourceManager.GetString("AllVerifiedCorrectly", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property AlternateRowsColor() As String
            Get
                Return ResourceManager.GetString("AlternateRowsColor", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property AlternativeConnection() As String
            Get
                Return ResourceManager.GetString("AlternativeConnection", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property AlwaysShowZero() As String
            Get
                Return ResourceManager.GetString("AlwaysShowZero", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property AmazonCredentials() As String
            Get
                Return ResourceManager.GetString("AmazonCredentials", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property AmazonS3() As String
            Get
                Return ResourceManager.GetString("AmazonS3", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property AMinusBDividedBPercentageBetweenParentheses() As String
            Get
                Return ResourceManager.GetString("AMinusBDividedBPercentageBetweenParentheses", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ANameForThisEnvironmentMustBeEstablished() As String
            Get
                Return ResourceManager.GetString("ANameForThisEnvironmentMustBeEstablished", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property AnAvailableUpdateExists() As String
            Get
                Return ResourceManager.GetString("AnAvailableUpdateExists", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property AndLowerCase() As String
            Get
                Return ResourceManager.GetString("AndLowerCase", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property Andorra() As String
            Get
                Return ResourceManager.GetString("Andorra", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property AndUpperCase() As String
            Get
                Return ResourceManager.GetString("AndUpperCase", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property AnEntityWithNameParameterBetweenQuotesAlreadyExists() As String
            Get
                Return ResourceManager.GetString("AnEntityWithNameParameterBetweenQuotesAlreadyExists", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property AnEnvironmentMustBeSelected() As String
            Get
                Return ResourceManager.GetString("AnEnvironmentMustBeSelected", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property AnErrorOccurredDuringDataValidation() As String
            Get
                Return ResourceManager.GetString("AnErrorOccurredDuringDataValidation", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property AnErrorOccurredDuringExecution() As String
            Get
                Return ResourceManager.GetString("AnErrorOccurredDuringExecution", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property AnErrorOccurredDuringQueryExecution() As String
            Get
                Return ResourceManager.GetString("AnErrorOccurredDuringQueryExecution", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property AnErrorOccurredDuringTheGetCallToThisResource() As String
            Get
                Return ResourceManager.GetString("AnErrorOccurredDuringTheGetCallToThisResource", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property AnErrorOccurredInTheApplicationAndWillNowClose() As String
            Get
                Return ResourceManager.GetString("AnErrorOccurredInTheApplicationAndWillNowClose", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property AnErrorOccurredWhileGeneratingClientSideCodeAtParameterBetweenQuotes() As String
            Get
                Return ResourceManager.GetString("AnErrorOccurredWhileGeneratingClientSideCodeAtParameterBetweenQuotes", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property AnErrorOccurredWhileReadingTheFile() As String
            Get
                Return ResourceManager.GetString("AnErrorOccurredWhileReadingTheFile", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property AnErrorOccurredWhileTryingToCreateTheLoginListener() As String
            Get
                Return ResourceManager.GetString("AnErrorOccurredWhileTryingToCreateTheLoginListener", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property AnimateGraphic() As String
            Get
                Return ResourceManager.GetString("AnimateGraphic", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property AnImportedTableWithAliasParameterBetweenQuotesAlreadyExists() As String
            Get
                Return ResourceManager.GetString("AnImportedTableWithAliasParameterBetweenQuotesAlreadyExists", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property AnItemWithSameKeyParameterBetweenQuotesWasAlreadyAdded() As String
            Get
                Return ResourceManager.GetString("AnItemWithSameKeyParameterBetweenQuotesWasAlreadyAdded", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property AnnotateEventInCalendas() As String
            Get
                Return ResourceManager.GetString("AnnotateEventInCalendas", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property AnonymousAccess() As String
            Get
                Return ResourceManager.GetString("AnonymousAccess", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property AnonymousConnectionsNotAllowed() As String
            Get
                Return ResourceManager.GetString("AnonymousConnectionsNotAllowed", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property AnoObjectOfTypeTypeWasExpectedButIsTypeParameterBetweenQuotes() As String
            Get
                Return ResourceManager.GetString("AnoObjectOfTypeTypeWasExpectedButIsTypeParameterBetweenQuotes", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property AnotherSqlServer() As String
            Get
                Return ResourceManager.GetString("AnotherSqlServer", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property AnUnexpectedErrorOccurredDuringThisCommandExecution() As String
            Get
                Return ResourceManager.GetString("AnUnexpectedErrorOccurredDuringThisCommandExecution", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property AnUnexpectedErrorOccurredWhileExportingInformation() As String
            Get
                Return ResourceManager.GetString("AnUnexpectedErrorOccurredWhileExportingInformation", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property AnUnexpectedProblemOccurredWhileTryingToOpenTheReport() As String
            Get
                Return ResourceManager.GetString("AnUnexpectedProblemOccurredWhileTryingToOpenTheReport", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property AnUnidentifiedErrorOccurredWhileSendingTheTestEmail() As String
            Get
                Return ResourceManager.GetString("AnUnidentifiedErrorOccurredWhileSendingTheTestEmail", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property APackedQueryIsAQueryOverTheResultOfAnotherQueryThisWindowIndicatesTheColumnsThatWillBeDisplayedInTheFinalResultAndHowEachShouldBeAdded() As String
            Get
                Return ResourceManager.GetString("APackedQueryIsAQueryOverTheResultOfAnotherQueryThisWindowIndicatesTheColumnsThatWillBeD" &
                        "isplayedInTheFinalResultAndHowEachShouldBeAdded", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property AParameterWithThisKeyAlreadyExists() As String
            Get
                Return ResourceManager.GetString("AParameterWithThisKeyAlreadyExists", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property APasswordProtectedDocumentCannotBeOpenedFromFileExplorer() As String
            Get
                Return ResourceManager.GetString("APasswordProtectedDocumentCannotBeOpenedFromFileExplorer", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ApplicationLoadCompleted() As String
            Get
                Return ResourceManager.GetString("ApplicationLoadCompleted", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property AProblemHasOccurredDuringTheLoadJob() As String
            Get
                Return ResourceManager.GetString("AProblemHasOccurredDuringTheLoadJob", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property AProblemHasOccurredExecutingParameter() As String
            Get
                Return ResourceManager.GetString("AProblemHasOccurredExecutingParameter", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property AProblemOccurredWhileQueryingTheDatabaseStructure() As String
            Get
                Return ResourceManager.GetString("AProblemOccurredWhileQueryingTheDatabaseStructure", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property APublishedVersionAlreadyExists() As String
            Get
                Return ResourceManager.GetString("APublishedVersionAlreadyExists", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property Arab() As String
            Get
                Return ResourceManager.GetString("Arab", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property Area() As String
            Get
                Return ResourceManager.GetString("Area", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property Areas() As String
            Get
                Return ResourceManager.GetString("Areas", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property AReportMustBeSelected() As String
            Get
                Return ResourceManager.GetString("AReportMustBeSelected", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property AreUniqueCandidatesColon() As String
            Get
                Return ResourceManager.GetString("AreUniqueCandidatesColon", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property Argentina() As String
            Get
                Return ResourceManager.GetString("Argentina", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ArgumentsColon() As String
            Get
                Return ResourceManager.GetString("ArgumentsColon", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ArgumentsSwapped() As String
            Get
                Return ResourceManager.GetString("ArgumentsSwapped", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property Array() As String
            Get
                Return ResourceManager.GetString("Array", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property Ascending() As String
            Get
                Return ResourceManager.GetString("Ascending", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ASingleQueryMustBeUsed() As String
            Get
                Return ResourceManager.GetString("ASingleQueryMustBeUsed", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property AskDeleteCustomActionParameterBetweenQuotes() As String
            Get
                Return ResourceManager.GetString("AskDeleteCustomActionParameterBetweenQuotes", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property AskDeleteParameterBetweenQuotes() As String
            Get
                Return ResourceManager.GetString("AskDeleteParameterBetweenQuotes", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property AskDeleteTheJobParameterBetweenQuotes() As String
            Get
                Return ResourceManager.GetString("AskDeleteTheJobParameterBetweenQuotes", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property AskEnsureWantActivateThisOption() As String
            Get
                Return ResourceManager.GetString("AskEnsureWantActivateThisOption", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property AskEnsureWantDeleteAllBundledConfiguration() As String
            Get
                Return ResourceManager.GetString("AskEnsureWantDeleteAllBundledConfiguration", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property AskEnsureWantDeleteBinding() As String
            Get
                Return ResourceManager.GetString("AskEnsureWantDeleteBinding", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property AskEnsureWantDeleteTheFile() As String
            Get
                Return ResourceManager.GetString("AskEnsureWantDeleteTheFile", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property AskEnsureWantDeleteTheJoinJoinParameterBetweenQuotes() As String
            Get
                Return ResourceManager.GetString("AskEnsureWantDeleteTheJoinJoinParameterBetweenQuotes", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property AskEnsureWantDeleteTheResourceParameterBetweenQuotes() As String
            Get
                Return ResourceManager.GetString("AskEnsureWantDeleteTheResourceParameterBetweenQuotes", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property AskEnsureWantDeleteThisPanel() As String
            Get
                Return ResourceManager.GetString("AskEnsureWantDeleteThisPanel", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property AskEnsureWantDeleteThisSheet() As String
            Get
                Return ResourceManager.GetString("AskEnsureWantDeleteThisSheet", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property AskEnsureWantDeleteThisStarColonParameterBetweenQuotes() As String
            Get
                Return ResourceManager.GetString("AskEnsureWantDeleteThisStarColonParameterBetweenQuotes", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property AskEnsureWantMoveSheetToThisNewPosition() As String
            Get
                Return ResourceManager.GetString("AskEnsureWantMoveSheetToThisNewPosition", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property AskEnsureWantReloadFileAndLoseChanges() As String
            Get
                Return ResourceManager.GetString("AskEnsureWantReloadFileAndLoseChanges", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property AskEnsureWantSaveItWithErrors() As String
            Get
                Return ResourceManager.GetString("AskEnsureWantSaveItWithErrors", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property AskEnsureWantUnprotectTheDocument() As String
            Get
                Return ResourceManager.GetString("AskEnsureWantUnprotectTheDocument", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property AskEnsureWantUpdateCronoServerToVersionParameter() As String
            Get
                Return ResourceManager.GetString("AskEnsureWantUpdateCronoServerToVersionParameter", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property AskSaveChanges() As String
            Get
                Return ResourceManager.GetString("AskSaveChanges", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property AskSaveChangesOfParameterBetweenQuotes() As String
            Get
                Return ResourceManager.GetString("AskSaveChangesOfParameterBetweenQuotes", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property AskWantDeleteAllSelectedBusinessItems() As String
            Get
                Return ResourceManager.GetString("AskWantDeleteAllSelectedBusinessItems", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property AskWantDeleteAllSelectedCubeElements() As String
            Get
                Return ResourceManager.GetString("AskWantDeleteAllSelectedCubeElements", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property AskWantDeleteConnectionParameterBetweenQuotes() As String
            Get
                Return ResourceManager.GetString("AskWantDeleteConnectionParameterBetweenQuotes", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property AskWantDeleteCubeParameterBetweenQuotes() As String
            Get
                Return ResourceManager.GetString("AskWantDeleteCubeParameterBetweenQuotes", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property AskWantDeleteFilterParameterBetweenQuotes() As String
            Get
                Return ResourceManager.GetString("AskWantDeleteFilterParameterBetweenQuotes", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property AskWantDeleteTheLicenseCurrentlyUsing() As String
            Get
                Return ResourceManager.GetString("AskWantDeleteTheLicenseCurrentlyUsing", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property AskWantDeleteTheParameterParameter() As String
            Get
                Return ResourceManager.GetString("AskWantDeleteTheParameterParameter", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property AskWantDeleteTheReportParameterBetweenQuotes() As String
            Get
                Return ResourceManager.GetString("AskWantDeleteTheReportParameterBetweenQuotes", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property AskWantRemoveParameterParameterBetweenQuotes() As String
            Get
                Return ResourceManager.GetString("AskWantRemoveParameterParameterBetweenQuotes", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property AskWantRenameThisFileToParameter() As String
            Get
                Return ResourceManager.GetString("AskWantRenameThisFileToParameter", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property AskWantSaveChangesToTheDocumentationOfParameterBetweenQuotes() As String
            Get
                Return ResourceManager.GetString("AskWantSaveChangesToTheDocumentationOfParameterBetweenQuotes", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property AskWantToCheckTheseParameterJoinsLastVerificationDateColonParameterLastVerificationTimeColonParameterSeconds() As String
            Get
                Return ResourceManager.GetString("AskWantToCheckTheseParameterJoinsLastVerificationDateColonParameterLastVerificationTime" &
                        "ColonParameterSeconds", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property AskWantToCheckThisJoinLastVerificationDataColonParameterLastVerificationTimeColonParameterSeconds() As String
            Get
                Return ResourceManager.GetString("AskWantToCheckThisJoinLastVerificationDataColonParameterLastVerificationTimeColonParamet" &
                        "erSeconds", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property AskWantToDeleteTheFolderParameterBetweenQuotesAndAllItsContents() As String
            Get
                Return ResourceManager.GetString("AskWantToDeleteTheFolderParameterBetweenQuotesAndAllItsContents", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property AskWantToExecuteTheFollowingCommand() As String
            Get
                Return ResourceManager.GetString("AskWantToExecuteTheFollowingCommand", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property AskWantToMoveTheDocumentToParameterBetweenQuotes() As String
            Get
                Return ResourceManager.GetString("AskWantToMoveTheDocumentToParameterBetweenQuotes", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property AskWantToRunItNow() As String
            Get
                Return ResourceManager.GetString("AskWantToRunItNow", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property AskWantToSelectANewPath() As String
            Get
                Return ResourceManager.GetString("AskWantToSelectANewPath", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property AskWantToUpdateThem() As String
            Get
                Return ResourceManager.GetString("AskWantToUpdateThem", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property AssemblyColon() As String
            Get
                Return ResourceManager.GetString("AssemblyColon", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ATemporaryCopyOfTheModifiedFilesHasBeenSavedCanRecoverFilesNextTimeOpenThisProject() As String
            Get
                Return ResourceManager.GetString("ATemporaryCopyOfTheModifiedFilesHasBeenSavedCanRecoverFilesNextTimeOpenThisProject", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property AtLeastParameterParameterMustBeSelected() As String
            Get
                Return ResourceManager.GetString("AtLeastParameterParameterMustBeSelected", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property AttachedColon() As String
            Get
                Return ResourceManager.GetString("AttachedColon", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property AttachmentNotIncluded() As String
            Get
                Return ResourceManager.GetString("AttachmentNotIncluded", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property AttachmentsNotIncluded() As String
            Get
                Return ResourceManager.GetString("AttachmentsNotIncluded", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property AtTheBeginning() As String
            Get
                Return ResourceManager.GetString("AtTheBeginning", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property AtTheEnd() As String
            Get
                Return ResourceManager.GetString("AtTheEnd", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property Australia() As String
            Get
                Return ResourceManager.GetString("Australia", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property Austria() As String
            Get
                Return ResourceManager.GetString("Austria", resourceCulture)
            End Get
        End Property
    End Class
End Namespace
