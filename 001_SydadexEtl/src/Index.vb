' Describes a parsed create-index statement and finds the project table it belongs to by matching
' each table's upper-cased name against the index's target table name. Tabla is Nothing when no
' table matches.
Imports Crono.Sql

<TipoCreate(InstructionType.CreateIndex)>
Public Class Index
    Inherits IndexStatementInfo
    Public Sub New(file As SydadexFile, i As IStatement)
        MyBase.New(file, i)
        Index = i
    End Sub

    Public Shadows Property Index As IIndex

    Public Shadows ReadOnly Property Tabla As Tabla
        Get
            Return Project.Tablas.Where(Function(t) t.NameInvariant.EsIgualA(Index.TableName.FullName)).FirstOrDefault
        End Get
    End Property

    Public Overrides Function GetInstructionType() As String
        Return Common.Language.Literals.Index
    End Function
End Class
