' Loads .xlsx workbooks found directly in a directory into SQL tables under one target schema. The
' directory action creates the schema and then runs one BulkExcelFileAction per file that is not
' excluded. Each file action opens its workbook over ODBC and runs a BulkOdbcTableAction for each
' sheet table, passing the parent along as the holder of the shared bulk settings.
Imports System.IO
Imports Sydadex.Sql

<CategoryAttribute("Bulk")>
<SDL("BULK EXCEL DIRECTORY")>
Public Class BulkExcelDirectoryAction
Inherits EngineAction
Implements IBulkAction

Public Property Driver As String = "{Microsoft Excel Driver (*.xls, *.xlsx, *.xlsm, *.xlsb)}"
Public Property Directory As DirectoryInfo
Public Property CleanMode As CleanTableMode = CleanTableMode.None Implements IBulkAction.CleanMode
Public Property CreateIfNotExists As Boolean = True Implements IBulkAction.CreateIfNotExists
Public Property TargetSchema As String = "excel"
Public Property ExcludeTables As List(Of String) = New List(Of String)
Public Property SkipEmptyTables As Boolean = False Implements IBulkAction.SkipEmptyTables
Public Property UseExcelFilenameAsTableName As Boolean = False
Public Property CommandTimeout As Integer = 30 Implements IBulkAction.CommandTimeout
Public Property Parameters As IEnumerable(Of ISydadexConsulta) Implements IBulkAction.Parameters
Public ReadOnly Property SourceConnection As IDataSource Implements IBulkAction.SourceConnection
	Get
		Throw New NotImplementedException()
	End Get
End Property

Public Overrides Sub Invoke(engine As EngineContext)
	' The schema is created before any file action runs, so every target name built below can be
	' created under TargetSchema.
	engine.Connection.CreateSchemaIfNotExist(TargetSchema, engine)
	For Each accion In SubActions()
		engine.Execute(accion)
	Next
End Sub


Public Function ExcelFiles() As IEnumerable(Of FileInfo)
	' Exclusion matches the whole file name, extension included, and ignores case: an entry
	' "ventas.xlsx" skips VENTAS.XLSX, while an entry "ventas" skips nothing.
	Dim orderedFiles = Directory.GetFilesTopDirectory("*.xlsx").Select(Function(file) New With {.file = file, .name = file.Name}).Where(Function(item) Not ExcludeTables.Select(Function(t) t.ToUpperInvariant()).Contains(item.name.ToUpperInvariant()))
	Return orderedFiles.Select(Function(t) t.file).ToList()

End Function

Protected Overrides Function CreateActions() As IEnumerable(Of EngineAction)
	Return ExcelFiles().Select(Function(t) New BulkExcelFileAction(Me, t)).ToList

End Function

Public Overrides Function ToString() As String
	Return "BULK EXCEL " & Directory.FullName
End Function
End Class

Public Class BulkExcelFileAction
Inherits EngineAction

Public Sub New(parent As BulkExcelDirectoryAction, file As FileInfo)
	_BulkExcelDirectory = parent
	_ExcelFile = file
End Sub

Public Property SkipEmptyTables As Boolean
Public ReadOnly Property BulkExcelDirectory As BulkExcelDirectoryAction
Public ReadOnly Property ExcelFile As FileInfo
Public Property CommandTimeout As Integer = 30
Public ReadOnly Property SourceConnection() As DatasourceGeneric
	Get
		' A new source is built on each read, for example Driver={Microsoft Excel Driver
		' (...)};Dbq=C:\data\Ventas.xlsx;.
		Dim cadena As String = $"Driver={BulkExcelDirectory.Driver};Dbq={ExcelFile.FullName};"
		Return New DatasourceGeneric With {.ConnectionString = cadena}
	End Get
End Property
Public Property Parameters As IEnumerable(Of ISydadexConsulta)

Public Overrides Sub Invoke(engine As EngineContext)
	Logger.WriteLine(String.Format(Language.Literals.ReadyToExtractAndLoadFileDataParameter, ExcelFile.Name))
	Dim tables = ExcelTables(SourceConnection)
	' Naming the target after the file requires exactly one table per workbook, so a workbook with
	' zero tables or with several tables throws.
	If BulkExcelDirectory.UseExcelFilenameAsTableName And tables.Count <> 1 Then
		Throw New SydadexException(Language.Literals.ExcelFileWithSeveralTableCannotUseUseExcelFilenameAsTableName)
	End If
	For Each table In tables
		Dim targetTable As String
		If BulkExcelDirectory.UseExcelFilenameAsTableName Then
			' With TargetSchema "excel" and the file Ventas.xlsx, this gives "excel." followed by
			' "Ventas" passed through Encorcheta.
			targetTable = $"{BulkExcelDirectory.TargetSchema}.{ExcelFile.NameWithoutExtension().Encorcheta()}"
		Else
			targetTable = $"{BulkExcelDirectory.TargetSchema}.{table.FullName}"
		End If
		Dim source = table.FullName
		' The first argument is the parent directory action, an IBulkAction holding CleanMode,
		' CreateIfNotExists, SkipEmptyTables and CommandTimeout, not this file action's own
		' properties of the same names.
		Dim accion = New BulkOdbcTableAction(BulkExcelDirectory, SourceConnection, source, targetTable)
		engine.Execute(accion)
	Next
End Sub
Public Overrides Function ToString() As String
	Return "BULK " & ExcelFile.Name
End Function
End Class
