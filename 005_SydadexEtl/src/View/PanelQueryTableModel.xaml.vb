' Lets the user edit a query-backed table model that belongs to a bulk action. The dialog works on
' a copy of the table's query together with model-bound target name, columns and joins. EditQuery
' edits these through a temporary QueryTableModel. When the user accepts, it refreshes the columns
' from the source and replaces the query, name, columns and column/join tree. The query can be run
' against the engine context's first catalog into GridValues. GuardarCambios requires a query and
' a target table name before writing the query back to the table.
Imports System.Windows
Imports ValmeZo
Imports Sydadex.Sql
Imports DorsaVel

Namespace View
Public Class PanelQueryTableModel
    Inherits Paneles.PanelBase


    Private _SelectedView As PanelQueryTableModelViews
    Public Property SelectedView As PanelQueryTableModelViews
        Get
            Return _SelectedView
        End Get
        Set(value As PanelQueryTableModelViews)
            _SelectedView = value
        End Set
    End Property

    Private _Query As Query

    Public ReadOnly Property QueryReadableString As String
        Get
            If Query Is Nothing Then Return Nothing
            ' Fills two localized literals, one with the first catalog's name and one with the
            ' query's column count. For example, 12 columns gives the catalog text followed by the
            ' column text for 12 in parentheses.
            Return $"{String.Format(ValmeZo.Language.Literals.QueryOfCatalogParameterBetweenBrakets, Me.EngineContext.FirstCatalog.Name)} ({String.Format(ValmeZo.Language.Literals.ParameterColumns, Query.Columns.Count)})"
        End Get
    End Property

    Public Property Query As Query
        Get
            Return _Query
        End Get
        Set
            _Query = Value

        End Set
    End Property

    <ModelProperty>
    Public Property TargetTableName As String

    <ModelProperty>
    Public Property Columns As IEnumerable(Of ICommonTableColumn)

    <ModelProperty>
    Public Property Joins As IEnumerable(Of JoinModel)


    Private _TableColumnsNode As Nodo

    Public Property TableColumnsNode As Nodo
        Get
            Return _TableColumnsNode
        End Get
        Set(value As Nodo)
            _TableColumnsNode = value
        End Set
    End Property

    Private ReadOnly _EngineContext As EngineContext
    Public ReadOnly Property EngineContext As EngineContext
        Get
            Return _EngineContext
        End Get
    End Property

    Private ReadOnly BulkAction As BulkAction

    Private ReadOnly _Project As Proyecto
    Private ReadOnly Property Project As Proyecto
        Get
            Return _Project
        End Get
    End Property

    Public Sub New(table As QueryTableModel, bulk As BulkAction, p As Proyecto)
        MyBase.New(ValmeZo.Language.Literals.DataModelTable)
        InitializeComponent()
        _Project = p
        Me.BulkAction = bulk
        ' The engine context must be resolved here because QueryReadableString and both value
        ' commands read its FirstCatalog.
        _EngineContext = bulk.GetEngineContext(table)
        ' This working copy replaces the table's own query only in GuardarCambios.
        Query = table.Query.SydadexClone
        Me.QueryTableModel = table
        ' The tree is built from the table as it was passed in, and EditQuery rebuilds it from the
        ' edited model.
        Me.TableColumnsNode = New NodeTableModelWithColumnsAndJoins(table, Project)
        StartSize = New Size(MinWidth, MinHeight)
        AcceptIconVisible = False
        EstablecerViewModel(table, False)
    End Sub

    Private ReadOnly QueryTableModel As QueryTableModel

    Private ReadOnly _EditQueryCommand As Comando = New Comando(Sub() EditQuery)
    Public ReadOnly Property EditQueryCommand As Comando
        Get
            Return _EditQueryCommand
        End Get
    End Property

    Private Sub EditQuery()
        ' The query takes the current target name before editing, and after acceptance the target
        ' name is read back from the query, keeping the two in step.
        Query.Name = TargetTableName
        ' The temporary model carries the edited columns, the working query and the original
        ' source name, so the real table stays untouched until save.
        Dim qmm = New QueryTableModel With {
            .Columns = Columns,
            .Query = Query,
            .SourceName = QueryTableModel.SourceName
        }
        If qmm.ShowEditQueryDialog(BulkAction, Me.Project) Then
            qmm.UpdateColumnsFromSource(BulkAction)
            Query = qmm.Query
            TargetTableName = Query?.Name
            Columns = qmm.Columns
            TableColumnsNode = New NodeTableModelWithColumnsAndJoins(qmm, Project)
        End If
    End Sub

    Private ReadOnly _ShowValuesCommand As Comando = New Comando(Sub() ShowValues)
    Public ReadOnly Property ShowValuesCommand As Comando
        Get
            Return _ShowValuesCommand
        End Get
    End Property

    Private ReadOnly _ShowTopValuesCommand As Comando = New Comando(Sub() ShowTopValues)
    Public ReadOnly Property ShowTopValuesCommand As Comando
        Get
            Return _ShowTopValuesCommand
        End Get
    End Property

    Private Sub ShowValues()
        ' The query's SQL is parsed, pointed at the first catalog, and regenerated before the grid
        ' loads it.
        Dim qstr = Query.SydadexSql
        Dim qvm = qstr.ToSydadexConsulta
        qvm.Catalog = EngineContext.FirstCatalog
        GridValues.SydadexSql = qvm.SydadexSql
        GridValues.Actualizar()
    End Sub

    Private Sub ShowTopValues()
        Dim qstr = Query.SydadexSql
        Dim qvm = qstr.ToSydadexConsulta
        qvm.Catalog = EngineContext.FirstCatalog
        ' Puts a "SELECT TOP 1000 *" line in front of the regenerated SQL, which limits the
        ' preview to 1000 rows.
        qstr = $"SELECT TOP {1000} *" & vbCrLf & qvm.SydadexSql
        GridValues.SydadexSql = qstr
        GridValues.Actualizar()
    End Sub

    Public Overrides Function GuardarCambios() As Boolean
        ' The query is checked first, then the target name, and each failure shows its own message
        ' and leaves the table unchanged.
        If Query Is Nothing Then
            UserInteraction.Box(ValmeZo.Language.Literals.NullQueryParameterExceptionMessage)
            Return False
        ElseIf TargetTableName.IsNullOrEmpty Then
            UserInteraction.Box(ValmeZo.Language.Literals.TheTargetTableNameMustBeSpecified)
            Return False
        End If
        ' The query is assigned before the base save, so it stays on the table even if the base
        ' save returns False.
        QueryTableModel.Query = Query
        Return MyBase.GuardarCambios()
    End Function
    Public Shared Function Show(table As QueryTableModel, bulk As BulkAction, p As Proyecto) As Boolean
        ' Returns the dialog's result, which is True only when the user accepts and the save
        ' succeeds.
        Return New PanelQueryTableModel(table, bulk, p).ShowDialog
    End Function

End Class
End Namespace
