' Wraps a CreateView statement; it inherits the catalog lookups and sets only the view icon and
' the Literals.View type text.
Imports ValmeZo
Imports ValmeZo.Language
Imports Sydadex.Sql
<TipoCreate(InstructionType.CreateView)>
Public Class ViewStatementInfo
	Inherits TableOrViewStatementInfo


	Sub New(ByVal [file] As SydadexFile, ByVal i As IStatement)
		MyBase.New(file, i)
	End Sub

	Public Overrides ReadOnly Property Icon As Images16
		Get
			Return Images16.VisualBasicView_16x16
		End Get
	End Property

	Public Overrides Function GetInstructionType() As String
		Return Literals.View
	End Function

End Class
