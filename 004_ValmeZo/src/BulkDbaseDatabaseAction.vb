Imports System.Data.Odbc
Imports Crono.Sql

''' <summary>
''' Carga las tablas de una base de datos de Dbase (Clipper) sobre un datasource
''' </summary>
''' <strong>Nomenclatura SQL:
''' "BULK DBASE" 'Ruta al directorio físico' INTO 'destino, [cree si no existe]' PASSWORD 'Password' DRIVER 'Driver' 
''' TABLE 'tabla 1' [[AS] LOAD ALL COLUMNS] [PARAMETERS [parametros]]; TABLE 'tabla N' [[AS] LOAD ALL COLUMNS] [PARAMETERS [parametros]];]</strong>
''' <example>
''' Carga las tablas Clientes y Facturas de la base de datos indicada en el esquema indicado
''' <code>
''' BULK DBASE '%ruta_al_dbf%' INTO BaseDeDatos[esquema] PASSWORD '%password%' DRIVER '%driver' WITHOUT FACES TABLE 'Clientes'; TABLE 'Facturas';
''' </code>
''' </example>
''' <category>Bulk</category>
<Sql.SDL("BULK DBASE")>
<Sql.CategoryAttribute("Bulk")>
Public Class BulkDbaseDatabaseAction
  Inherits ValmeZo.EngineAction
  Implements IBulkAction
  ''' <summary>
  ''' The driver name is placed as-is in the connection string built by SourceConnection.
  ''' </summary>
  Public Property Driver As String = "{Microsoft dBase Driver (*.dbf)}"
  Public Property Directory As System.IO.DirectoryInfo

  Public Property TargetSchema As String = "dbase"
  Public Property CommandTimeout As Integer = 30 Implements IBulkAction.CommandTimeout
  ''' <summary>
  ''' Compared without regard to case, and only used when Tables is Nothing.
  ''' </summary>
  Public Property ExcludeTables As List(Of String) = New List(Of String)
  Public Property SkipEmptyTables As Boolean = False Implements IBulkAction.SkipEmptyTables
  Public Property CleanMode As CleanTableMode = CleanTableMode.None Implements IBulkAction.CleanMode
  Public Property CreateIfNotExists As Boolean = True Implements IBulkAction.CreateIfNotExists
  ''' <summary>
  ''' When set, this list is loaded as given and ExcludeTables is ignored.
  ''' </summary>
  Public Property Tables As IEnumerable(Of String)

  Public Property Parameters As IEnumerable(Of Sql.ISydadexConsulta) Implements IBulkAction.Parameters

  Public Overrides Sub Invoke(engine As EngineContext)
    ' The schema is created on the engine's connection before any table is loaded. Each table
    ' then runs as its own sub-action.
    engine.Connection.CreateSchemaIfNotExist(TargetSchema, engine)
    For Each action As Common.EngineAction In SubActions()
      engine.Execute(action)
    Next
  End Sub

  ''' <summary>
  ''' If Tables is not set, uses the names of the *.dbf files at the top of Directory, without
  ''' extension, minus ExcludeTables. For example, Clientes.dbf and Facturas.dbf with
  ''' ExcludeTables {"FACTURAS"} give only "Clientes".
  ''' </summary>
  Function TablesToLoad() As IEnumerable(Of String)
    If Not Tables Is Nothing Then
      Return Tables
    End If
    Dim files As IEnumerable(Of System.IO.FileInfo) = ValmeZo.ExtensionesDeDirectoryInfo.GetFilesTopDirectory(Directory, "*.dbf")
    Dim tablas As IEnumerable(Of String) = files.Select(Function(ByVal [file] As System.IO.FileInfo) New With {
                                                              .file = [file],
                                                              .name = [file].NameWithoutExtension()
                                                              }) _
                                                              .Where(Function(ByVal a) Not ExcludeTables.Select(Function(ByVal t) t.ToUpperInvariant()).Contains(a.name.ToUpperInvariant())) _
                                                              .Select(Function(a) a.name) _
                                                              .ToList()

    Return tablas
  End Function

  Protected Overloads Overrides Function CreateActions() As IEnumerable(Of Common.EngineAction)
    ' The same name is used as the source table and as the target table. With the default
    ' schema, "Clientes" goes to "dbase.Clientes", with neither part bracketed.
    Dim actions As List(Of ValmeZo.BulkOdbcTableAction) = TablesToLoad().Select(Of Common.BulkOdbcTableAction)(Function(ByVal t As String) New ValmeZo.BulkOdbcTableAction(Me, t, $"{TargetSchema}.{t}")).ToList()
    Return actions
  End Function

  Public ReadOnly Property SourceConnection As Sql.IDataSource Implements IBulkAction.SourceConnection
    Get
      ' A new data source is built on every read. The default driver gives "Driver={Microsoft
      ' dBase Driver (*.dbf)};Dbq=<full path of Directory>;".
      Dim constring As String = $"Driver={Driver};Dbq={Directory.FullName};"
      Return New Sql.DatasourceGeneric With {.ConnectionString = constring}
    End Get
  End Property

  Public Overrides Function ToString() As String
    Return $"BULK DBASE {Directory.FullName}"
  End Function
End Class
