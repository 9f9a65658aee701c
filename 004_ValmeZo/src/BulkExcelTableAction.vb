' Loads one sheet or range of a parent Excel action by handing it to an ODBC table load. Invoke
' takes the source name from the ExcelTable and the destination from its ActualTargetTableName. It
' always brackets the destination and places it in the parent's TargetSchema, while the source is
' bracketed only when needed. It then runs a BulkOdbcTableAction on the engine, passing the parent
' as the IBulkAction that supplies the connection and options.
Imports System.Data.Odbc
Imports Crono.Sql

''' <summary>
''' Escribir datos del TablaExcel en una base de datos
''' </summary>
Public Class BulkExcelTableAction
  Inherits EngineAction

  Public Property Parameters As IEnumerable(Of Sql.ICronoConsulta)
  Public ReadOnly Property BulkExcel As BulkExcelAction
  Public ReadOnly Property ExcelTable As ExcelTable
  Sub New(parent As Common.BulkExcelAction, tableName As Common.ExcelTable)
    Me._BulkExcel = parent
    Me._ExcelTable = tableName
  End Sub

  Public Overrides Sub Invoke(engine As EngineContext)
    ''Asignamos las propiedades para hacer Bulk de cada hoja.
    Dim fromTable As String = Me.ExcelTable.Name
    Dim targetTable As String = Me.ExcelTable.ActualTargetTableName
    Logger.WriteLine(String.Format(Language.Literals.ReadyToExtractAndLoadTableDataParameter, fromTable))
    Dim fullname As String = $"{Me.BulkExcel.TargetSchema}.{targetTable.Encorcheta}"
    Dim token As String = fromTable.EncorchetaSiToca
    Dim bulk As New ValmeZo.BulkOdbcTableAction(Me.BulkExcel, token, fullname)
    engine.Execute(bulk)
  End Sub

  Public Overrides Function ToString() As String
    Return $"BULK {Me.ExcelTable.Name}"
  End Function
End Class
