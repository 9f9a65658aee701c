' Builds tree nodes for an export job file and its queries. The file node holds the job's
' ExportJobAction, lists the items of its Source as children and writes the action back to disk
' after its properties or a child query are edited. Each child is either a single export query,
' with commands to edit it, show its SQL, view its values or export it to Excel, or a group that
' lists its own items the same way. Query commands reach the job through the nearest
' NodeExportJobFile ancestor. Before each one runs, the query's Catalog is looked up again by guid
' from the job's Source.
Imports DorsaVel
Imports DorsaVel.Paneles
Imports ValmeZo.Language, ValmeZo
Imports Sydadex.Sql
Imports DralaZa

Namespace View
''' <summary>
''' Representa un archivo *.cronotask
''' </summary>
Public Class NodeExportJobFile : Inherits NodoArchivo

    ''' <summary>
    ''' In-memory model of the file; edits to it reach disk only through OverwriteFile.
    ''' </summary>
    Friend ReadOnly Action As ExportJobAction

    Public Sub New(file As IO.FileInfo, action As ExportJobAction, p As Proyecto)
        MyBase.New(p, file)

        Me.Action = action

        AutoLeerHijos = True

        ToolTip = $"{action.Name}: {action.Description}"

        ObtenedorHijos = Function() action.Source.Items
        ConstructorNodos = Function(query) New NodeExportQuery(query)

        ' Properties comes first, then a separator (Nothing), then the inherited commands, with
        ' the diagram command last.
        Comandos = {PropertiesCommand, Nothing}.Concat(Comandos).ConcatOne(ShowDataModelDiagramCommand)

        ComandoDobleClick = PropertiesCommand

    End Sub

    Private Sub ShowProperties()
        ' Only a confirmed dialog rewrites the file and refreshes the node, which reads the
        ' children from Source again.
        If PanelExportJob.Show(Action) Then
            OverwriteFile()
            Actualizar()
        End If
    End Sub

    Private Sub ShowDataModelDiagram()
        PanelDataModelDiagram.Show(Action.Source, Project)
    End Sub

    Friend Sub OverwriteFile()
        FileInfo.WriteText(Action.SydadexSerialize(Of ExportJobAction))
        ' Saving may change whether Source is set, so the diagram command re-checks whether it can
        ' run.
        ShowDataModelDiagramCommand.RaiseCanExecuteChanged()
    End Sub

    Private ReadOnly PropertiesCommand As New Comando(Literals.Properties, AddressOf ShowProperties)

    ''' <summary>
    ''' The command is enabled only while Action.Source is not Nothing.
    ''' </summary>
    Protected ReadOnly ShowDataModelDiagramCommand As New Comando(ShowDataModel, AddressOf ShowDataModelDiagram, Function() Action.Source IsNot Nothing) With {
        .Icono = Recursos.BitmapImage("/Resources/img/16x16/branch.png")
    }

End Class

Public Class NodeExportQuery : Inherits Nodo

    Private _ExportQuery As ExportQuery

    Public ReadOnly Property NodeExportJobFile As NodeExportJobFile
        Get
            ' Query commands use this ancestor to reach the shared Action and its Source, and to
            ' save changes.
            Return Me.FindParentNode(Of NodeExportJobFile)()
        End Get
    End Property

    Public ReadOnly Property ExportQuery As ExportQuery
        Get
            Return _ExportQuery
        End Get
    End Property

    Public Sub New(exportQueryBase As IExportQueryBase)
        MyBase.New()

        Texto = exportQueryBase.Name

        ' Any base that is not an ExportQuery must be an ExportQueryGroup, because the DirectCast
        ' below runs when the children are read.
        If TypeOf exportQueryBase Is ExportQuery Then
            _ExportQuery = exportQueryBase
            Comandos = {
                QueryPropertiesCommand,
                ShowSydadexSqlCommand,
                ShowValuesCommand,
                ExportToExcelCommand
            }
            ComandoDobleClick = QueryPropertiesCommand
            Icono = Recursos.BitmapImage("/Resources/img/16x16/table_sql.png")
        Else
            ObtenedorHijos = Function() DirectCast(exportQueryBase, ExportQueryGroup).Items
            ConstructorNodos = Function(eqb) New NodeExportQuery(eqb)
            Icono = Recursos.BitmapImage("/Resources/img/16x16/folder_closed.png")
        End If

    End Sub

#Region "Properties"

    Private Sub QueryProperties()
        UpdateQueryCatalog()
        Dim opt = New Reports.PanelQueryPropertiesOptions(ExportQuery.Query)

        Dim p As New Reports.PanelQueryProperties(opt)

        ' Cancelling leaves the node, the query and the file unchanged. Confirming updates all
        ' three in that order.
        If p.ShowDialog Then
            Texto = p.Query.Name
            ExportQuery.Query = p.Query
            NodeExportJobFile.OverwriteFile()
        End If
    End Sub

    Private ReadOnly QueryPropertiesCommand As New Comando(EditQuery, AddressOf QueryProperties) With {
        .Icono = Recursos.BitmapImage("/Resources/img/16x16/pencil.png")
    }

#End Region

#Region "Export to excel"

    Private Sub ExportToExcel()
        ' The workbook is built from the query's table over the job's Source and saved to a
        ' temporary .xlsx file. It is disposed by the Using block before the file is started.
        Dim f = TempDirectory.GetTempFile(FileExtensions.xlsx)

        Using wb = ExportQuery.Table(NodeExportJobFile.Action.Source).DataSet.ToExcelWorkbook
            wb.SaveAs(f.FullName)
        End Using

        f.Start()
    End Sub

    Private ReadOnly ExportToExcelCommand As New Comando(Literals.ExportToExcel, AddressOf ExportToExcel)

#End Region

#Region "Show Sql"

    Private Sub ShowSydadexSql()
        UpdateQueryCatalog()
        PanelSydadexSql.ShowDialog(ExportQuery.Query.SydadexSql, New PanelSydadexSqlOptions With {
                                 .Catalog = ExportQuery.Query.Catalog})
    End Sub

    Private ReadOnly ShowSydadexSqlCommand As New Comando(ShowSql, AddressOf ShowSydadexSql)

#End Region

#Region "Show values"

    Private Sub ShowValues()
        UpdateQueryCatalog()
        PanelValores.Mostrar(ExportQuery.Query.Catalog, ExportQuery.Query.SydadexSql)
    End Sub

    Private ReadOnly ShowValuesCommand As New Comando(Literals.ShowValues, AddressOf ShowValues)

#End Region

    ''' <summary>
    ''' Each time, the catalog is looked up by the query's CatalogGuid in the job's Source, so the
    ''' query uses the catalog object the job currently holds.
    ''' </summary>
    Private Sub UpdateQueryCatalog()
        Dim c = NodeExportJobFile.Action.Source.GetCatalogByGuid(ExportQuery.CatalogGuid)

        ' If no catalog matches the guid, the command stops with this exception before any SQL is
        ' shown or run.
        If c Is Nothing Then Throw New SydadexException(UnexpectedErrorTheCatalogOfTheQueryHasNotBeenLocated)

        ExportQuery.Query.Catalog = c
    End Sub

End Class
End Namespace
