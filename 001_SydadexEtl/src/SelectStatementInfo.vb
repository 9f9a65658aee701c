' Wraps a Select statement and works out which of its source names are not defined in the project.
Imports ValmeZo
Imports Sydadex.Sql
<TipoCreate(New InstructionType() {InstructionType.Select})>
Public Class SelectStatementInfo
	Inherits StatementInfo

	Private _Origenes As List(Of String)

	Sub New(ByVal [file] As SydadexFile, ByVal create As IStatement)
		MyBase.New([file], create)
	End Sub

	Public Function Origenes() As List(Of String)
		If _Origenes Is Nothing Then
			' Computed once and then cached: the distinct full names of table and alias references
			' that Project.Buscar cannot resolve.
			_Origenes = (From ref In Referencias
									 Where ref.Type = IdentifierType.Table Or ref.Type = IdentifierType.Alias
									 Select ref.FullName).
									 Distinct.
									 Where(Function(s) Project.Buscar(s) Is Nothing).
									 ToList
		End If
		Return _Origenes
	End Function


	Public Function ContieneReferenciaA(ByVal name As String) As Boolean
		' Compares identifiers with EsIgualA directly instead of using their FullName; this hides
		' the base method, so calls made through a StatementInfo reference still use the base
		' version.
		Return Referencias.Any(Function(r) r.EsIgualA(name))
	End Function

	Public Overrides Function GetInstructionType() As String
		Return "Select"
	End Function


End Class
