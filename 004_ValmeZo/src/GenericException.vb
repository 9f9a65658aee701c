Partial Public Class GenericException
	Inherits Exception

	''' <summary>
	''' Hides Exception.Data; an Exception-typed reference still sees the base dictionary.
	''' </summary>
	Public Property Data As Object

End Class
