''' <summary>
''' Associates the marked target with a console program type, kept in ConsoleProgramType.
''' </summary>
Public Class ConsoleProgramAttribute
    Inherits Attribute

    Public Property ConsoleProgramType As Type

    Sub New(t As Type)
        Me.ConsoleProgramType = t
    End Sub

End Class
