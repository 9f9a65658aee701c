' Holds a dialog for editing a table model: its name, target name in the HUB, columns and joins,
' seeded from the NameTableModel passed in. Three commands act on that state. One re-reads the
' column list from the data source and rebuilds the columns-and-joins node. The other two load the
' table's rows into GridValues. Saving requires both names before the base save runs, and Show
' opens the panel modally and returns the dialog result.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports ValmeZo
Imports Sydadex.Sql
Imports DorsaVel
Imports DorsaVel.Paneles

Namespace View

    Partial Public Class PanelNameTableModel
        Inherits PanelBase

        Public Property SelectedView As PanelNameTableModelViews

        ''' <summary>
        ''' Nombre de la tabla.
        ''' </summary>
        <ModelProperty>
        Public Property TableName As String

        ''' <summary>
        ''' Nombre de la tabla en el HUB (Target).
        ''' </summary>
        <ModelProperty>
        Public Property TargetTableName As String

        <ModelProperty>
        Public Property Columns As IEnumerable(Of ICommonTableColumn)


        <ModelProperty>
        Public Property Joins As IEnumerable(Of JoinModel)


        Public Property TableColumnsNode As Nodo
        Public ReadOnly Property DataSource As IDataSource
        Private ReadOnly Property Project As Proyecto

        Public Sub New(table As NameTableModel, ds As IDataSource, p As Proyecto)
            MyBase.New(ValmeZo.Language.Literals.DataModelTable)
            Me.InitializeComponent()
            Me._Project = p
            Me._DataSource = ds
            ' The node is built from the incoming table here. UpdateColumns replaces it later with
            ' a node built from a new model, so this one reflects the schema only until the
            ' columns are refreshed.
            Me.TableColumnsNode = New NodeTableModelWithColumnsAndJoins(table, Project)

            StartSize = New Size(MinWidth, MinHeight)
            AcceptIconVisible = False

            EstablecerViewModel(table, False)
        End Sub


        Public ReadOnly Property UpdateColumnsCommand As Wpf.Comando = New Comando(Sub(a) UpdateColumns())

        ''' <summary>
        ''' Fetches the table info by the identifier form of TableName and takes its columns. It
        ''' then packs the current names, those columns and the existing joins into a new
        ''' NameTableModel, so the node is rebuilt without modifying the table object the panel was
        ''' opened with.
        ''' </summary>
        Private Sub UpdateColumns()

            DataSource.EngineContext
            Dim tinfo = DataSource.GetTableInfo(Me.TableName.ToIdentifier)
            Me.Columns = tinfo.Columns

            Dim ntx As New NameTableModel With {.TableName = Me.TableName}
            With ntx
                .TargetTableName = Me.TargetTableName
                .Columns = Me.Columns
                .Joins = Me.Joins
            End With

            Me.TableColumnsNode = New NodeTableModelWithColumnsAndJoins(ntx, Project)
        End Sub

        Public ReadOnly Property ShowValuesCommand As Wpf.Comando = New Comando(Sub(a) ShowValues())

        Private Sub ShowValues()

            ' Sets the grid's query from the table identifier and reruns it.
            GridValues.SydadexSql = ExtensionesDeIForeignKey.SelectAllSql(Me.TableName.ToIdentifier, Nothing)
            GridValues.Actualizar()

        End Sub
        Public ReadOnly Property ShowTopValuesCommand As Wpf.Comando = New Comando(Sub(a) ShowTopValues())

        Private Sub ShowTopValues()

            ' Same as ShowValues, but 1000 is passed to SelectTopSql as the row limit.
            GridValues.SydadexSql = ExtensionesDeIForeignKey.SelectTopSql(Me.TableName.ToIdentifier, 1000)
            GridValues.Actualizar()

        End Sub
        ''' <summary>
        ''' TableName is checked before TargetTableName, so if both are empty the user sees only the
        ''' table-name message. Either failure returns False before the base save is reached.
        ''' </summary>
        Public Overrides Function GuardarCambios() As Boolean

            If String.IsNullOrEmpty(TableName) Then
                UserInteraction.Box(ValmeZo.Language.Literals.TheTableNameMustBeSpecified)
                Return False
            End If
            If String.IsNullOrEmpty(TargetTableName) Then
                UserInteraction.Box(ValmeZo.Language.Literals.TheTargetTableNameMustBeSpecified)
                Return False
            End If

            Return MyBase.GuardarCambios
        End Function

        ''' <summary>
        ''' The result is whatever ShowDialog returns for the new panel, so callers learn only
        ''' whether the dialog was accepted.
        ''' </summary>
        Public Shared Function Show(table As NameTableModel, ds As IDataSource, p As Proyecto) As Boolean

            Dim pan As New PanelNameTableModel(table, ds, p)
            Return pan.ShowDialog

        End Function
    End Class
End Namespace
