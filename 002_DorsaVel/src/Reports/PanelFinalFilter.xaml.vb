' Edits a query's final filter formula in a dialog and writes it back only when the dialog is
' accepted and the formula checks out. Show builds the panel, whose constructor fills SQL from the
' query's current filter and turns the switch on when that text is non-empty. VerificarFormula
' parses the text and applies it to a clone of the query. It then has the catalog transpile the
' clone's SQL and checks parameters, so the real query is never changed while checking.
' GuardarCambios either clears the filter or, after a passing check, stores the name and a freshly
' parsed expression on the query.
Imports System.Windows.Controls
Imports Alternet.Editor
Imports Alternet.Syntax
Imports ValmeZo
Imports Sydadex.Sql
Imports System.ComponentModel
Imports ValmeZo.Language

Namespace Reports
Public Class PanelFinalFilter
    Inherits Paneles.PanelBase
    Implements IPanelFormula
    ''' <summary>
    ''' filterToAppend is joined to any existing formula with AND. For example, "A = 1" plus "B = 2"
    ''' gives "(A = 1) AND B = 2". The use-filter switch starts on only when the result is non-empty.
    ''' </summary>
    Private Sub New(query As Query, filterToAppend As String)
        MyBase.New(Literals.FinalFilter)
        ' The command is built with a condition that reads UseFinalFilter, so checking is tied to
        ' the switch being on.
        VerificarCommand = New Comando(AddressOf Verificar, Function() UseFinalFilter)
        InitializeComponent()
        _Query = query
        FinalFilterName = query.FinalFilterName
        ' Nothing when the query has no final filter yet, which sends an appended filter to the
        ' plain assignment below.
        SQL = query.FinalFilter?.SydadexSql
        If filterToAppend.IsNotNullOrEmpty Then
            If SQL.IsNullOrEmpty Then
                SQL = filterToAppend
            Else
                SQL = "(" & SQL & ") AND " & filterToAppend
            End If
        End If
        UseFinalFilter = SQL.IsNotNullOrEmpty
        StartSize = New System.Windows.Size(780, 380)
        AcceptIconVisible = False
        MostrarBtnCancelar = True
        DataContext = New Clon(Me)
    End Sub

    Private _SQL As String
    Public Property SQL As String
        Get
            Return _SQL
        End Get
        Set(value As String)
            _SQL = value
        End Set
    End Property

    Private _UseFinalFilter As Boolean
    Public Property UseFinalFilter As Boolean
        Get
            Return _UseFinalFilter
        End Get
        Set(value As Boolean)
            _UseFinalFilter = value
        End Set
    End Property

    Private _FinalFilterName As String
    Public Property FinalFilterName As String
        Get
            Return _FinalFilterName
        End Get
        Set(value As String)
            _FinalFilterName = value
        End Set
    End Property

    Private _Query As Query
    Public ReadOnly Property Query As Query
        Get
            Return _Query
        End Get
    End Property

    Private Sub Verificar()
        UserInteraction.Box(VerificarFormula)
    End Sub
    Public Function VerificarFormula() As common.ExecutionResult
        If SQL.IsNotNullOrEmpty Then
            ' TryToExpression gives Nothing on bad text, and ToExpression is then called only to
            ' turn the parse error into a warning message.
            Dim expression = SQL.TryToExpression(Nothing)
            If expression Is Nothing Then
                Try
                    expression = SQL.ToExpression(Nothing)
                Catch ex As Exception
                    Return New common.ExecutionResult(ex.Message, ExecutionResultType.Warning)
                End Try
            End If
            ' The filter is set on a clone so that a failed check leaves the edited query
            ' untouched.
            Dim QueryClonada As Query = Query.Clone
            QueryClonada.FinalFilter = New ExpressionFilterable(expression)

            Dim finalFIlterSql = QueryClonada.SydadexSql

            Try
                ' Transpiling the whole cloned query catches errors that only show up once the
                ' filter sits inside the full SQL; any exception becomes a warning.
                Query.Catalog.TranspileSingle(finalFIlterSql)
            Catch ex As Exception
                Return New common.ExecutionResult(ex.Message, ExecutionResultType.Warning)
            End Try

            ' The parameter check runs only when the query exposes ParameterDependent; otherwise a
            ' transpiled formula passes.
            If DirectCast(Query, SydadexExpression)?.ParameterDependent IsNot Nothing Then
                If Not expression.CheckExpressionParameters(DirectCast(Query, SydadexExpression).ParameterDependent, Query.Catalog) Then
                    Return New common.ExecutionResult(Literals.YouMustDefinieVariableToUseThem, Common.ExecutionResultType.Warning)
                End If
            End If

            Return New common.ExecutionResult(Literals.FormulaValidatedCorrectly, Common.ExecutionResultType.Correct)
        End If

        ' Empty text counts as Correct, so saving with the switch on and no formula succeeds.
        Return New common.ExecutionResult(Literals.ThereIsNoFormula, Common.ExecutionResultType.Correct)
    End Function

    Public Overrides Function GuardarCambios() As Boolean
        ' With the switch off, both filter and name are cleared without any check, whatever text
        ' is in the editor.
        If UseFinalFilter = False Then
            Query.FinalFilter = Nothing
            Query.FinalFilterName = Nothing
            Return True
        End If
        Dim result = VerificarFormula()
        ' Any result other than Correct, including warnings, is shown and keeps the panel open by
        ' returning False.
        If result.ResultType <> Common.ExecutionResultType.Correct Then
            UserInteraction.Box(result)
            Return False
        End If

        Query.FinalFilterName = FinalFilterName
        ' The switch can be on with empty text: the filter is then removed but the name is still
        ' stored.
        If SQL.IsNullOrEmpty Then
            Query.FinalFilter = Nothing
        Else
            Query.FinalFilter = New ExpressionFilterable(SQL.ToExpression(Nothing))
        End If
        Return True
    End Function

    Private _VerificarCommand As Comando
    Public Property VerificarCommand As Comando
        Get
            Return _VerificarCommand
        End Get
        Set(value As Comando)
            _VerificarCommand = value
        End Set
    End Property

    ''' <summary>
    ''' Opens the panel with only the query's existing filter; returns whatever MostrarVentana
    ''' returns.
    ''' </summary>
    Public Shared Function Show(query As Common.Query) As Boolean
        Return Show(query, Nothing)
    End Function

    Public Shared Function Show(query As Common.Query, filterToAppend As String) As Boolean
        Return Paneles.VentanaBase.MostrarVentana(New PanelFinalFilter(query, filterToAppend))
    End Function

    Public Sub AgregarTexto(ByVal texto As String) Implements IPanelFormula.AgregarTexto
        ' Inserts at the editor's current position, then focus is returned to the editor on the
        ' dispatcher at Render priority, after the current input handling is done.
        txtFormula.Source.Insert(texto, False)
        Dispatcher.BeginInvoke(Sub()
                                   txtFormula.Focus()
                               End Sub, System.Windows.Threading.DispatcherPriority.Render)
    End Sub
End Class
End Namespace
