' Edits a report column's formula, alias and flags on working copies of their values: the
' constructor loads them from the QueryColumn, the SQL text is parsed into an expression whenever
' it is set, and SaveChanges writes everything back. Validation runs the formula through the query
' catalog's transpiler. It uses a clone of the query, so the real query stays unchanged until
' saving. IsCalculated decides both how SQL is parsed (with or without the catalog) and which node
' tree is published as the root beside the formula. The alias can be derived from the parsed
' formula when AutomaticAlias is on.
Imports ValmeZo
Imports Sydadex.Sql
Imports System.Windows
Namespace Reports
''' <summary>
''' Lógica de interacción para PanelColumnGeneralModule.xaml
''' </summary>
Partial Public Class PanelColumnGeneralModule
    Inherits PanelColumnModuleBase
    Implements IPanelFormula

    Public Shared ReadOnly AutomaticAliasProperty As DependencyProperty = DependencyProperty.Register(NameOf(AutomaticAlias), GetType(Boolean), GetType(PanelColumnGeneralModule))
    Public Shared ReadOnly IsMeasureProperty As DependencyProperty = DependencyProperty.Register(NameOf(IsMeasure), GetType(Boolean), GetType(PanelColumnGeneralModule))
    ''' <summary>
    ''' Changing IsCalculated through a binding also rebuilds the root node, via
    ''' OnIsCalculatedPropertyChanged.
    ''' </summary>
    Public Shared ReadOnly IsCalculatedProperty As DependencyProperty = DependencyProperty.Register(NameOf(IsCalculated), GetType(Boolean), GetType(PanelColumnGeneralModule), New FrameworkPropertyMetadata(AddressOf OnIsCalculatedPropertyChanged))

    Public Property AutomaticAlias As Boolean
        Get
            Return CBool(GetValue(AutomaticAliasProperty))
        End Get
        Set(value As Boolean)
            SetValue(AutomaticAliasProperty, value)
        End Set
    End Property

    Public Property IsMeasure As Boolean
        Get
            Return CBool(GetValue(IsMeasureProperty))
        End Get
        Set(value As Boolean)
            SetValue(IsMeasureProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' Root of the tree offered beside the formula: the column node when calculated, the catalog
    ''' node otherwise; it is set only by CalculateRootNode.
    ''' </summary>
    Private Shared ReadOnly RootNodeProperty As DependencyProperty = DependencyProperty.Register("RootNode", GetType(Nodo), GetType(PanelColumnGeneralModule))
    Private _LinkedView As VistasPropiedadesColumna = VistasPropiedadesColumna.General

    Private Shared Sub OnIsCalculatedPropertyChanged(pcgm As PanelColumnGeneralModule, e As DependencyPropertyChangedEventArgs)
        pcgm.CalculateRootNode()
    End Sub

    Private Sub CalculateRootNode()
        ' Stays Nothing, which clears the tree, while no Query is set.
        Dim RootNode As Nodo = Nothing
        If Query IsNot Nothing Then
            If IsCalculated Then
                ' Each node is built the first time it is needed and reused when IsCalculated
                ' flips back.
                If NodoSydadexColumnas Is Nothing Then NodoSydadexColumnas = New NodoSydadexColumnasEditor(Query, Column, Me)
                RootNode = NodoSydadexColumnas
            Else
                If NodoSydadexObjetosExtendido Is Nothing Then NodoSydadexObjetosExtendido = New NodoSydadexObjetosExtendido2(Query.Catalog, Me)
                RootNode = NodoSydadexObjetosExtendido
            End If
        End If
        SetValue(RootNodeProperty, RootNode)
    End Sub

    ''' <summary>
    ''' Above the base default of 0, so PanelColumnProperties validates and saves this page after
    ''' pages that keep the default.
    ''' </summary>
    Private _SaveOrder As Integer = 10

#Region "Whereclause"
    Private NodoSydadexColumnas As NodoSydadexColumnasEditor
    Private NodoSydadexObjetosExtendido As NodoSydadexObjetosExtendido2
#End Region
    Private ReadOnly Column As QueryColumn
    Private ReadOnly Query As Query

    Public Overrides ReadOnly Property LinkedView As VistasPropiedadesColumna
        Get
            Return _LinkedView
        End Get
    End Property

    Public Overrides ReadOnly Property SaveOrder As Integer
        Get
            Return _SaveOrder
        End Get
    End Property

    Public Property IsCalculated As Boolean
        Get
            Return CBool(GetValue(IsCalculatedProperty))
        End Get
        Set(value As Boolean)
            SetValue(IsCalculatedProperty, value)
            CalculateRootNode()
        End Set
    End Property

    Private _Alias As String
    Public Property [Alias] As String
        Get
            ' With AutomaticAlias on and SQL that parsed, the name is recomputed on each read. A
            ' fresh column from Query.NewColumn gets the current formula and IsCalculated, and its
            ' automatic name is taken. If that throws, the previously stored alias is returned.
            If AutomaticAlias AndAlso Expression IsNot Nothing Then
                Try
                    Dim NewColumn As QueryColumn = Query.NewColumn
                    NewColumn.EsCalculoFinal = IsCalculated
                    NewColumn.SydadexExpression.Value = CreateExpression()
                    _Alias = NewColumn.NombreAutomaticoParaColumna
                Catch ex As Exception
                End Try
            End If
            Return _Alias
        End Get
        Set(value As String)
            _Alias = value
        End Set
    End Property


#Region "Expression"
    ''' <summary>
    ''' Serves here only as a parse-success marker: UpdateExpression sets it when SQL is assigned,
    ''' and it stays Nothing while SQL does not parse.
    ''' </summary>
    Private Expression As SydadexExpression
    Private _SQL As String

    Public Property SQL As String
        Get
            Return _SQL
        End Get
        Set(value As String)
            _SQL = value
            UpdateExpression()
        End Set
    End Property

    Public ReadOnly Property IsFinalEnabled As Boolean
        Get
            ' A final calculation needs other columns in the query; with none, the constructor
            ' forces IsCalculated to False.
            Return Query.Columns.Count > 0
        End Get
    End Property
#End Region

    Public Sub New(col As QueryColumn, query As Query)
        MyBase.New()
        InitializeComponent()
        ' Column and Query must be set before IsCalculated, whose setter builds the root node from
        ' Query. IsCalculated must be set before SQL, whose parsing depends on it.
        Column = col
        Me.Query = query
        AutomaticAlias = col.AutomaticAlias
        [Alias] = col.Alias
        IsCalculated = col.EsCalculoFinal
        IsMeasure = col.EsIndicador
        If IsFinalEnabled = False Then
            IsCalculated = False
        End If
        ' A column without an alias starts with an empty formula, and an empty formula then turns
        ' AutomaticAlias on; a brand-new column gets SQL = "" and an automatic name.
        If col.Alias.IsNullOrEmpty Then
            SQL = String.Empty
        Else
            SQL = col.SydadexExpression.SydadexSqlWithoutUnnecessaryGuids
        End If
        If SQL.IsNullOrEmpty Then AutomaticAlias = True
    End Sub

    Public Property VerificarCommand As New Comando(AddressOf Verificar)

    Private Sub Verificar()
        UserInteraction.Box(VerificarFormula())
    End Sub

    Private Sub UpdateExpression()
        Try
            Dim iexp As IExpression = CreateExpression()
            Expression = If(iexp Is Nothing, Nothing, New ExpressionFilterable(iexp))
        Catch ex As Exception
            Expression = Nothing
        End Try
    End Sub

    Private Function CreateExpression() As IExpression
        Dim iexp As IExpression
        If IsCalculated = True Then
            ' Calculated formulas are parsed with no catalog, others against the query's catalog;
            ' a Nothing result means the text did not parse, which VerificarFormula handles.
            iexp = SQL.TryToExpression(Nothing)
        Else
            iexp = SQL.TryToExpression(Query.Catalog)
        End If
        Return iexp
    End Function

    Function VerificarFormula() As ExecutionResult
        Dim iexp As IExpression = CreateExpression()
        Dim sqlText As String
        ' When the normal parse gave nothing, a strict parse without the catalog supplies the
        ' error message. If that parse succeeds, the text is checked on its own as SELECT
        ' <formula>;
        If iexp Is Nothing Then
            Try
                iexp = Me.SQL.ToExpression(Nothing) 'We first check that the format is correct
            Catch ex As Exception
                Return New ExecutionResult(ex.Message, ExecutionResultType.Error)
            End Try
            sqlText = String.Format("SELECT {0};", SQL)
        Else
            ' Otherwise the pending edits go onto this column inside a clone of the query, found
            ' by AliasInterno or appended at the end, so the whole query's SQL is transpiled
            ' without touching the real query.
            Dim queryClone As Query = Me.Query.Clone
            Dim queryCol As QueryColumn = queryClone.Columns.Where(Function(col) col.AliasInterno = Column.AliasInterno).ToList.FirstOrDefault
            If queryCol Is Nothing Then
                queryCol = queryClone.NewColumn()
                queryClone.Columns.Insert(queryClone.Columns.Count, queryCol)
            End If

            queryCol.SydadexExpression.Value = iexp
            queryCol.Alias = Me.Alias
            queryCol.AutomaticAlias = Me.AutomaticAlias
            queryCol.EsCalculoFinal = IsCalculated
            queryCol.EsIndicador = IsMeasure
            sqlText = queryClone.SydadexSql
        End If

        ' Any transpile failure becomes an Error result carrying the exception message.
        Try
            Query.Catalog.TranspileSingle(sqlText)
        Catch ex As Exception
            Return New ExecutionResult(ex.Message, ExecutionResultType.Error)
        End Try
        ' Only when the query has parameter dependencies must the formula's parameters pass this
        ' check.
        If Query?.ParameterDependent IsNot Nothing AndAlso Not CreateExpression().CheckExpressionParameters(Query.ParameterDependent, Query.Catalog) Then
            Return New ExecutionResult(ValmeZo.Language.Literals.YouMustDefinieVariableToUseThem, ExecutionResultType.Error)
        End If
        Return New ExecutionResult(ValmeZo.Language.Literals.FormulaValidatedCorrectly, ExecutionResultType.Correct)
    End Function

    Public Sub AgregarTexto(texto As String) Implements IPanelFormula.AgregarTexto
        txtFormula.Source.Insert(texto, False)
        ' Focus is requested through the dispatcher at Render priority, so it runs after the
        ' insertion has been processed rather than during it.
        Me.Dispatcher.BeginInvoke(Sub()
                                      txtFormula.Focus()
                                  End Sub, System.Windows.Threading.DispatcherPriority.Render)
    End Sub

    Public Overrides Sub SaveChanges()

        Column.Alias = [Alias]
        Column.EsCalculoFinal = IsCalculated
        Column.EsIndicador = IsMeasure
        Column.AutomaticAlias = AutomaticAlias
        ' The expression is parsed again with the current IsCalculated, so a flag change made
        ' after the last SQL edit is still honored.
        Column.SydadexExpression.Value = CreateExpression()
    End Sub

    Public Overrides Function CanSaveChanges() As Boolean
        ' Checks run in order: non-blank alias, no leading @, then formula verification; the first
        ' failure shows its message and blocks the save.
        If String.IsNullOrEmpty([Alias].Trim()) Then
            UserInteraction.Box(ValmeZo.Language.Literals.YouMustSpecifyANameForThisColumn)
            Return False
        End If
        If [Alias].StartsWith("@") Then
            UserInteraction.Box(ValmeZo.Language.Literals.TheColumnNameCannotBeginWithArroba)
            Return False
        End If
        Dim r = VerificarFormula()
        If r.ResultType <> ExecutionResultType.Correct Then
            UserInteraction.Box(r)
            Return False
        End If
        Return True
    End Function
End Class
End Namespace
