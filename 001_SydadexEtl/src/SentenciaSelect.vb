<TipoCreate(New Sql.InstructionType() {Sql.InstructionType.[Select]})>
Public Class SentenciaSelect
    Inherits SelectStatementInfo

    Public Sub New(file As SydadexFile, create As Sql.IStatement)
        MyBase.New(file, create)
    End Sub

End Class
