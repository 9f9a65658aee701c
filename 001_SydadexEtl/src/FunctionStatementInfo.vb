' Wraps a CreateFunction statement and differs from StatementInfo only in its function icon and in
' taking its type text from Literals._Function.
Imports ValmeZo
Imports ValmeZo.Language
Imports Sydadex.Sql
<TipoCreate(InstructionType.CreateFunction)>
Public Class FunctionStatementInfo
	Inherits StatementInfo


	Sub New(ByVal [file] As SydadexFile, ByVal create As IStatement)
		MyBase.New([file], create)
	End Sub


	Public Overrides ReadOnly Property Icon As Images16
		Get
			Return Images16.function_16x16
		End Get
	End Property

	Public Overrides Function GetInstructionType() As String
		Return Literals._Function
	End Function
End Class
