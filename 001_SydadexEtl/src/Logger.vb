Imports Crono.Sql

<TipoCreate(InstructionType.CREATE_LOGGER)>
Public Class Logger
    Inherits InstruccionBase

    Sub New(file As CronoFile, i As IInstruccion)
        MyBase.New(file, i)
    End Sub

    Public Overrides Function GetInstructionType() As String
        Return "Logger"
    End Function

End Class
