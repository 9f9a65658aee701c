' Wraps a CreateIndex statement and looks up, among the project's tables, the table that the index
' belongs to.
Imports ValmeZo
Imports ValmeZo.Language
Imports Sydadex.Sql
<TipoCreate(InstructionType.CreateIndex)>
Public Class IndexStatementInfo
	Inherits StatementInfo

	Public Property Index As IIndex

	Sub New(ByVal [file] As SydadexFile, ByVal i As IStatement)
		MyBase.New(file, i)
		' The statement is assigned to an IIndex property, so it has to implement IIndex for this
		' assignment to succeed.
		Me.Index = i
	End Sub

	Public ReadOnly Property Tabla As TableStatementInfo
		Get
			' Compares each table's upper-cased name with the index's full table name and yields
			' Nothing when no project table matches.
			Return Project.Tablas.
				Where(Function(t) t.NameInvariant.EsIgualA(Index.TableName.FullName)).
				FirstOrDefault
		End Get
	End Property

	Public Overrides Function GetInstructionType() As String
		Return Literals.Index
	End Function

End Class
