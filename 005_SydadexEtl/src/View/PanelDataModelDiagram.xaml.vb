' Shows a data model as a diagram and, when the model is a BulkAction, offers commands to manage
' its sources, import tables, SQL queries and catalog queries, edit its properties, run it and
' save it to a file. For a bulk model the constructor keeps the original object and works on a
' CronoClone of it, plus a separately cloned sources list, so edits stay off the original until
' SaveBulk copies fields back and writes the serialized original to the file. Every bulk command's
' can-execute check requires IsBulk.
Imports ValmeZo
Imports System.IO
Imports Crono.Sql
Imports DorsaVel
Imports DorsaVel.Paneles

Namespace View
Public Class PanelDataModelDiagram
    Inherits PanelBase


    Public ReadOnly Property Project As Proyecto

    Public ReadOnly Property DataModel As IDataModel
    Public ReadOnly Property IsBulk As Boolean
    Public Property BulkSources As IEnumerable(Of Sql.ISource)
    Private ReadOnly BulkFile As FileInfo
    Private ReadOnly OriginalBulk As BulkAction


    Sub New(model As IDataModel, file As FileInfo, p As Proyecto)
        MyBase.New(ValmeZo.Language.Literals.Diagram)
        Me.InitializeComponent()
        Me._Project = p
        If TypeOf model Is BulkAction Then
            ' This runs on the original model before cloning, so both the kept original and the
            ' working copy carry its result.
            model.Cast(Of BulkAction).TryEnsureAllTableWithColumns
            _IsBulk = True
            BulkSources = model.Cast(Of BulkAction).Sources.CronoClone
            OriginalBulk = model
            Me.BulkFile = file

            Me._DataModel = model.CronoClone

        Else
            Me._DataModel = model
        End If
        Me.StartSize = New System.Windows.Size(935, 580)
        MostrarBtnAceptar = False
        MostrarBtnCancelar = False

        DataContext = New Clon(Me)

    End Sub

#Region "Bulk"
    Public ReadOnly Property BulkSourcesCommand As New Comando(AddressOf ManageBulkSources, Function() IsBulk)

    Public ReadOnly Property BulkPropertiesCommand As New Comando(AddressOf BulkProperties, Function() IsBulk)
    ''' <summary>
    ''' These three take the command parameter and are enabled only when it has the type their
    ''' handler expects.
    ''' </summary>
    Public ReadOnly Property BulkImportTableCommand As New Comando(AddressOf BulkImportTable, Function(ds) IsBulk AndAlso TypeOf ds Is IDataSource)
    Public ReadOnly Property BulkImportSqlQueryCommand As New Comando(AddressOf BulkImportSqlQuery, Function(ds) IsBulk AndAlso TypeOf ds Is IDataSource)
    Public ReadOnly Property BulkImportCatalogQueryCommand As New Comando(AddressOf BulkImportCatalogQuery, Function(catdef) IsBulk AndAlso TypeOf catdef Is CatalogDefinition)

    Public ReadOnly Property SaveBulkCommand As New Comando(AddressOf SaveBulk, Function() IsBulk)

    Public ReadOnly Property ExecuteBulkCommand As New Comando(AddressOf ExecuteBulk, Function() IsBulk)

    Public ReadOnly Property UpdateCommand As New Comando(AddressOf Update)
    Private Sub ManageBulkSources()
        ' On cancel the manager hands back the same list, so both assignments leave the sources as
        ' they were.
        Me.BulkSources = PanelBulkSourcesManager.Show(Me.BulkSources, Project)
        Me.DataModel.Cast(Of BulkAction).Sources = Me.BulkSources
        UpdateMainTreeView()
    End Sub
    Private Sub BulkProperties()
        PanelBulkProperties.Show(Me.DataModel)
    End Sub
    Private Sub BulkImportTable(ds As IDataSource)
        ' The diagram's tables are refreshed only when the import reports success.
        If Me.DataModel.Cast(Of BulkAction).ImportDatabaseTable(ds) Then
            UpdateMainTreeView()
        End If
    End Sub
    Private Sub BulkImportSqlQuery(ds As IDataSource)
        If Me.DataModel.Cast(Of BulkAction).ImportDatabaseQuery(ds, Me.Project) Then
            UpdateMainTreeView()
        End If
    End Sub
    Private Sub BulkImportCatalogQuery(catDef As CatalogDefinition)
        If Me.DataModel.Cast(Of BulkAction).ImportCatalogQuery(catDef) Then
            UpdateMainTreeView()
        End If
    End Sub
    Private Sub ExecuteBulk()
        Me.Project.ExecuteInteractive(CreateBulk())
    End Sub

    Private Overloads Function CreateBulk() As BulkAction
        ' Execution uses a further clone whose Sources are replaced by BulkSources, so running the
        ' bulk never alters the diagram's working model.
        Dim bulk = DirectCast(DataModel.CronoClone, BulkAction)
        bulk.Sources = BulkSources
        Return bulk
    End Function
    Dim IsSaved As Boolean = False
    Private Sub SaveBulk() 'Este es el save del diagrama, no el save del model (proyecto)
        ' DataModel is the clone of OriginalBulk; only sources, target connection, default schema,
        ' tables, name and command timeout are copied back, so other changes on the working copy
        ' are not written.
        Dim bulk As BulkAction = DataModel
        OriginalBulk.Sources = BulkSources
        OriginalBulk.TargetConnection = bulk.TargetConnection
        OriginalBulk.TargetDefaultSchema = bulk.TargetDefaultSchema
        OriginalBulk.Tables = bulk.Tables
        OriginalBulk.Name = bulk.Name
        OriginalBulk.CommandTimeout = bulk.CommandTimeout
        BulkFile.WriteText(OriginalBulk.CronoSerialize)
        IsSaved = True
    End Sub


    Private Sub Update()
        DiagramControl.UpdateDataModel()
    End Sub
    Private Sub UpdateMainTreeView()
        DiagramControl.RefreshTables()
    End Sub
    Public Shared Function Show(model As IDataModel, p As Proyecto) As Boolean
        Return Show(model, Nothing, p)
    End Function
    Public Shared Function Show(model As IDataModel, file As FileInfo, p As Proyecto) As Boolean
        Dim panel As New PanelDataModelDiagram(model, file, p)
        panel.ShowDialog()
        ' True only if SaveBulk ran at least once before the dialog closed; the dialog's own
        ' result is not used.
        Return panel.IsSaved
    End Function

    Public ReadOnly Property CloseCommand As New Comando(Sub() Me.Close)
#End Region
End Class
End Namespace
