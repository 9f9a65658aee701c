''' <summary>
''' Wraps a delegate as an engine action: Invoke passes the engine context to Task, and ToString
''' returns the Name given at construction.
''' </summary>
Public Class TaskAction
    Inherits EngineAction

    Public Property Name As String

    Public Property Task As Action(Of EngineContext)

    Public Sub New(ByVal t As Action(Of EngineContext), ByVal name As String)
        Me.Name = name
        Me.Task = t
    End Sub

    Public Overrides Sub Invoke(ByVal engine As EngineContext)
        Task.Invoke(engine)
    End Sub

    Public Overrides Function ToString() As String
        Return Name
    End Function

End Class
