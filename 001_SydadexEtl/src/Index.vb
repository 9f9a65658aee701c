Imports Crono.Sql

<TipoCreate(InstructionType.CreateIndex)>
Public Class Index
    Inherits IndexStatementInfo
    Public Sub New(file As SydadexFile, i As IStatement)
        MyBase.New(file, i)
    End Sub

End Class
