' Wraps a Logger statement, reporting "Logger" as its type and keeping the base class's default
' icon.
Imports ValmeZo
Imports Sydadex.Sql
<TipoCreate(InstructionType.Logger)>
Public Class LoggerStatementInfo
	Inherits StatementInfo

	Public Sub New(ByVal file As SydadexFile, ByVal i As IStatement)
		MyBase.New(file, i)
	End Sub

	Public Overrides Function GetInstructionType() As String
		Return "Logger"
	End Function

End Class
