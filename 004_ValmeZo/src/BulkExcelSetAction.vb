' Loads an explicit list of Excel sheets into a target schema, each sheet named together with its
' workbook file relative to one directory. CreateActions validates the inputs and yields one
' BulkExcelAction per ExcelTable, copying the schema, clean mode and driver from this set, and
' Invoke runs those sub-actions.
Imports System.IO
Imports Sydadex.Sql

<SDL("BULK EXCEL SET")>
<CategoryAttribute("Bulk")>
Public Class BulkExcelSetAction
Inherits EngineAction
Public Property Directory As DirectoryInfo
Public Property CleanMode As CleanTableMode = CleanTableMode.None
Public Property TargetSchema As String = "excel"
Public Property Driver As String = "{Microsoft Excel Driver (*.xls, *.xlsx, *.xlsm, *.xlsb)}"
Public Property Tables As IEnumerable(Of ExcelTable)

Public Overrides Sub Invoke(engine As EngineContext)
	SubActions.Execute(engine)
End Sub

''' <summary>
''' Because this is an iterator, the checks run only when the actions are enumerated, and a missing
''' file throws only when the loop reaches that entry.
''' </summary>
Protected Overrides Iterator Function CreateActions() As System.Collections.Generic.IEnumerable(Of EngineAction)
	If Directory Is Nothing Then
		Throw New SydadexException(Language.Literals.BaseDirectoryNotSpecified)
	End If
	If Not Directory.Exists Then
		Throw New SydadexException($"{String.Format(Language.Literals.TheSpecfiedDirectoryDoesNotExistsParameterBetweenParentheses, Directory.FullName)}")
	End If
	If Tables Is Nothing Then
		Throw New SydadexException($"{Language.Literals.TablesToLoadNotSpecified}")
	End If
	For Each tabla In Tables
		If tabla.Filename Is Nothing Then
			Throw New SydadexException(Language.Literals.FileNameToLoadNotSpecified)
		End If
		Dim excel As FileInfo = Directory.Combine(tabla.Filename)
		If Not excel.Exists Then
			Throw New SydadexException($"{String.Format(Language.Literals.TheFileDoesNotExistsParameterBetweenParentheses, excel.FullName)}")
		End If
		' Each entry gets its own action with a one-element Tables array, so a workbook named by
		' two entries is opened twice.
		Yield New BulkExcelAction() With {
			.TargetSchema = TargetSchema,
			.CleanMode = CleanMode,
			.ExcelFile = excel,
			.Driver = Driver,
			.Tables = {tabla}
		}
	Next

End Function
End Class
