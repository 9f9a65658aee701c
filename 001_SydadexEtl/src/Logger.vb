Imports Crono.Sql

<TipoCreate(InstructionType.Logger)>
Public Class Logger
    Inherits LoggerStatementInfo

    Sub New(file As SydadexFile, i As IStatement)
        MyBase.New(file, i)
    End Sub

End Class
