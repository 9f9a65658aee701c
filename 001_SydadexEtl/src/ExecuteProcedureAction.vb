Imports ValmeZo

''' <summary>
''' Runs a procedure of the project (or one named) as EXEC through an ExecuteNonQueryAction: the
''' name goes into the statement unquoted, and no parameters are passed.
''' </summary>
Public Class ExecuteProcedureAction
    Inherits ValmeZo.ExecuteProcedureAction
    Public Sub New(i As StatementInfo)
        Me.Procedure = i
        Me.Name = i.Name
    End Sub

    Public Sub New(name As String)
        Me.Name = name
    End Sub

    Public Property Procedure As StatementInfo

    Public Overrides Function ToString() As String
        Return If(Procedure?.Name, Name)
    End Function

    Public Overrides Sub Invoke(engine As EngineContext)
        ' The name goes into the statement unquoted, and no parameters are passed.
        Call New ExecuteNonQueryAction("EXEC " & If(Procedure?.Name, Name)).Execute(engine)
    End Sub

End Class
