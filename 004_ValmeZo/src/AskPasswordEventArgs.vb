''' <summary>
''' Event data holding a settable Password and a Cancel flag that a handler can fill in.
''' </summary>
Public Class AskPasswordEventArgs
	Inherits EventArgs

	Public Property Cancel As Boolean

	Public Property Password As String
End Class
