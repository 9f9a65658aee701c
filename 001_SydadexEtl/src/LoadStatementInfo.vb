' Gathers the statements that move or maintain data (merge, update, insert, delete, truncate,
' check table, rebuild indexes) under one Load type. Each one is linked to the project table named
' by its main identifier.
Imports ValmeZo
Imports Sydadex.Sql
<TipoCreate(InstructionType.Merge,
			InstructionType.Update,
			InstructionType.Insert,
			InstructionType.Delete,
			InstructionType.TruncateTable,
			InstructionType.CheckTable,
			InstructionType.RebuildIndexes)>
Public Class LoadStatementInfo
	Inherits StatementInfo

	Sub New(file As SydadexFile, i As IStatement)
		MyBase.New(file, i)
	End Sub

	Public Overrides ReadOnly Property Icon As Images16
		Get
			Return Images16.ActiveDirectoryUserProperty_16x16
		End Get
	End Property

	Public ReadOnly Property Tabla As TableStatementInfo
		Get
			' Picks the first table whose Name equals the main identifier, or Nothing when none
			' does.
			Return Project.Tablas.
				Where(Function(t) MainIdentifier.EsIgualA(t.Name)).
				FirstOrDefault
		End Get
	End Property

	''' <summary>
	''' Always answers False, so several loads into the same table never count as duplicates, unlike
	''' the base check.
	''' </summary>
	Public Overrides Function EstaRepetido() As Boolean
		Return False
	End Function
	Public Overrides Function GetInstructionType() As String
		Return Language.Literals.Load
	End Function

End Class
