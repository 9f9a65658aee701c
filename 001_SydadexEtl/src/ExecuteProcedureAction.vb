Imports ValmeZo

Public Class ExecuteProcedureAction
    Inherits EngineAction
    Public Sub New(i As InstruccionBase)
        Me.Procedure = i
    End Sub

    Public Property Procedure As InstruccionBase

    Public Overrides Function ToString() As String
        Return Procedure.Name
    End Function

    Public Overrides Sub Invoke(engine As EngineContext)
        ' The name goes into the statement unquoted, and no parameters are passed.
        Dim consulta = "EXEC " & Procedure.Name
        Call New ExecuteNonQueryAction(consulta).Execute(engine)
    End Sub
End Class
