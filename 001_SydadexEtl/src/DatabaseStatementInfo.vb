' Wraps a CreateDatabase statement and changes only two things from StatementInfo: the icon, a
' blue cube, and the type text "Database".
Imports ValmeZo
Imports Sydadex.Sql
<TipoCreate(InstructionType.CreateDatabase)>
Public Class DatabaseStatementInfo
	Inherits StatementInfo


	Sub New(ByVal [file] As SydadexFile, ByVal create As IStatement)
		MyBase.New([file], create)
	End Sub


	Public Overrides ReadOnly Property Icon As Images16
		Get
			Return Images16.Cube_Blue_16x16
		End Get
	End Property

	Public Overrides Function GetInstructionType() As String
		Return "Database"
	End Function

End Class
