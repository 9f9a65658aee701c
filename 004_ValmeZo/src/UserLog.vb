''' <summary>
''' Lleva cuenta de las peticiones que ha realizado un usuario
''' </summary>
<Sql.SDL("UserLog")>
Public Class UserLog
	Public Property UserName As String
	Public Property LogDate As Date
	Public Property Request As String

	Sub New()

	End Sub

	''' <summary>
	''' LogDate is local time at construction. The parameterless constructor leaves every field
	''' at its default.
	''' </summary>
	Public Sub New(userName As String, request As String)
		Me.LogDate = Date.Now
		Me.UserName = userName
		Me.Request = request
	End Sub

End Class
