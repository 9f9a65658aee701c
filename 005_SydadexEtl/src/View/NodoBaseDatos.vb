' Tree node for a data source whose database info has been read, created by NodeDataSource in its
' own place. Its children are a tables node and a routines node, both built from the same info and
' source. Its commands prepend properties and data-model diagram to those of the base class.
Imports ValmeZo
Imports Sydadex.Sql
Imports DorsaVel
Imports DorsaVel.Paneles

Namespace View
Friend Class NodoBaseDatos
    Inherits NodeDatabase

    Private ReadOnly Project As Proyecto
    Public ReadOnly Property IsCurrentEnvironment As Boolean
    Private ReadOnly DataSource As IDataSource

    Private _DatabaseInfo As DatabaseInfo
    ''' <summary>
    ''' The database read through the node's source, kept for the node's diagrams.
    ''' </summary>
    Private ReadOnly Property DatabaseInfo As DatabaseInfo
        Get
            ' Built from the data source on first use of the diagram command and reused
            ' afterwards.
            If _DatabaseInfo Is Nothing Then _DatabaseInfo = New DatabaseInfo(DataSource)
            Return _DatabaseInfo
        End Get
    End Property

#Region "Comands"

    Private ReadOnly PropertiesCommand As New Comando(ValmeZo.Language.Literals.Properties, Sub() PanelDatabaseProperties.ShowDialog(DataSource))
    Protected ReadOnly ShowDataModelDiagramCommand As New Comando(ValmeZo.Language.Literals.ShowDataModel, Sub() ShowDataModelDiagram()) With {.Icono = Wpf.Recursos.BitmapImage("/Resources/img/16x16/branch.png")}

#End Region 'Comands

    Public Sub New(pyto As Proyecto, info As DbInfo, ds As IDataSource, name As String, isCurrentEnvironment As Boolean)
        MyBase.New(ds)
        Me.Project = pyto
        Me.DataSource = ds
        Me.Texto = name
        Me._IsCurrentEnvironment = isCurrentEnvironment

        ' The info read by NodeDataSource is handed to both children, so nothing is read again
        ' here.
        ObtenedorHijos = Function() New Object() {New NodeEtlDatabaseTables(pyto, info, ds), New NodeEtlDatabaseRoutines(pyto, info, ds)}

        ConstructorNodos = Function(n) CType(n, Wpf.Nodo)

        ' Comandos here still holds what the base constructor set, so these two commands come
        ' first and the inherited ones follow.
        Comandos = Enumerable.Concat(
            {PropertiesCommand, ShowDataModelDiagramCommand},
            Comandos)
    End Sub

    Private Sub ShowDataModelDiagram()
        PanelDataModelDiagram.Show(Me.DatabaseInfo, Project)
    End Sub

End Class
End Namespace
