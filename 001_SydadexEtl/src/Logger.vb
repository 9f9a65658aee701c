Imports Crono.Sql

<TipoCreate(InstructionType.Logger)>
Public Class Logger
    Inherits LoggerStatementInfo

    ''' <summary>
    ''' Passes the file and statement unchanged to LoggerStatementInfo, adding no state of its own.
    ''' </summary>
    Sub New(file As SydadexFile, i As IStatement)
        MyBase.New(file, i)
    End Sub

    ''' <summary>
    ''' Always returns the fixed name "Logger".
    ''' </summary>
    Public Overrides Function GetInstructionType() As String
        Return "Logger"
    End Function

End Class
