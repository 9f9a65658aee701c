Partial Public Class MarkdownOptions

	''' <summary>
	''' The markdown is turned into a mail's HTML body.
	''' </summary>
	Property IsMail As Boolean

End Class
