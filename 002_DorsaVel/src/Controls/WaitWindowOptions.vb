' Plain settings holder with a header text, an action and a Boolean flag.
Namespace Controls
Public Class WaitWindowOptions

    Public Property Header As String

    Public Property Action As Action

    Public Property ThrowExecutionExceptions As Boolean

End Class
End Namespace
