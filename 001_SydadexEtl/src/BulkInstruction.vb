' Wraps a Bulk-tagged statement, reporting "Bulk" as its type and keeping the base class's default
' icon.
Imports ValmeZo
Imports Sydadex.Sql
<TipoCreate(InstructionType.Bulk)>
Public Class BulkInstruction
	Inherits StatementInfo


	Public Sub New(ByVal [file] As SydadexFile, ByVal create As IStatement)
		MyBase.New([file], create)
	End Sub

	Public Overrides Function GetInstructionType() As String
		Return "Bulk"
	End Function

End Class
