Imports System.IO
Imports Crono.Sql

''' <summary>
''' Carga el contenido de los libros de una hoja de Excel en un datasource de SQL. 
''' Por cada archivo de excel, se generará una base de datos. Cada base de datos se almacenará en este orden: primero se subirán 
''' el resto de hojas del libro, y de último las hojas de cálculo.
''' </summary>
<Sql.SDL("BULK EXCEL")>
<Sql.CategoryAttribute("Bulk")>
Public Class BulkExcelAction
  Inherits EngineAction
  Implements IBulkAction
  ''' <summary>
  ''' Passed to ExcelOdbcConnection when SourceConnection is read.
  ''' </summary>
  Public Property Driver As String = "{Microsoft Excel Driver (*.xls, *.xlsx, *.xlsm, *.xlsb)}"
  Public Property ExcelFile As System.IO.FileInfo

  ''' <summary>
  ''' Indica el comportamiento a realizar cuando llegue la hora de añadir datos a una tabla con contenido. 
  ''' </summary>
  ''' <returns></returns>
  Public Property CleanMode As CleanTableMode = CleanTableMode.None Implements IBulkAction.CleanMode
  ''' <summary>
  ''' Indica si se crea el destino si es necesario.
  ''' </summary>
  ''' <returns></returns>
  Public Property CreateIfNotExists As Boolean = True Implements IBulkAction.CreateIfNotExists

  Public Property TargetSchema As String = "excel"
  Public Property CommandTimeout As Integer = 30 Implements IBulkAction.CommandTimeout


  ''' <summary>
  ''' Definición de los libros y tablas destino y origen del archivo de Excel
  ''' </summary>
  ''' <returns></returns>
  Public Property Tables As IEnumerable(Of ExcelTable)

  ''' <summary>
  ''' Indica si se hace caso omiso de las tablas sin datos.
  ''' </summary>
  ''' <returns></returns>
  Public Property SkipEmptyTables As Boolean = False Implements IBulkAction.SkipEmptyTables

  Public Property Parameters As IEnumerable(Of Sql.ISydadexConsulta) Implements IBulkAction.Parameters

  Public Overrides Sub Invoke(engine As EngineContext)
    ' Both checks run before the schema is created, so nothing is created in the target when the
    ' file is missing or Tables is not set.
    If Not Me.ExcelFile.Exists Then Throw New FileNotFoundException(Language.Literals.TheSourceExcelFileNotExists)
    If Me.Tables Is Nothing Then Throw New CronoException(Language.Literals.TablesBetweenQuotesPropertyMustBeDefined)

    ' The schema is created on the engine's connection, not on the workbook connection.
    engine.Connection.CreateSchemaIfNotExist(Me.TargetSchema, engine)

    For Each action As Common.EngineAction In Me.SubActions()
      engine.Execute(action)
    Next
  End Sub

  Protected Overloads Overrides Function CreateActions() As IEnumerable(Of Common.EngineAction)
    ' One action per ExcelTable, in the same order as Tables.
    Return Me.Tables.Select(Of Common.BulkExcelTableAction)(Function(ByVal t As ExcelTable) New ValmeZo.BulkExcelTableAction(Me, t)).ToList()
  End Function

  Public Overrides Function ToString() As String
    Return $"BULK EXCEL {Me.ExcelFile.FullName}"
  End Function

  Public ReadOnly Property SourceConnection As Sql.IDataSource Implements IBulkAction.SourceConnection
    Get
      ' A new connection is built from the file and Driver on every read.
      Return Me.ExcelFile.ExcelOdbcConnection(Me.Driver)
    End Get
  End Property
End Class
