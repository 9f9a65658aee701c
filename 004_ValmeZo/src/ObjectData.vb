' Gives data-backed markdown objects a stable element id, and renders their rows as a markdown
' table.
Imports System.Text.Json.Serialization
Imports System.Security.Cryptography
Imports Sydadex.Sql

Public Class ObjectData

	Property Content As String
	Property ObjectId As String
	Property Data As List(Of Dictionary(Of String, Object))
	Property SydadexSql As String

	''' <summary>
	''' ObjectId wins; otherwise the id is "item" plus the first five MD5 characters of the SQL,
	''' then of the Content, so equal sources share an id, with "xx" as the last fallback.
	''' </summary>
	ReadOnly Property Id As String
		Get
			If Me.ObjectId IsNot Nothing Then Return Me.ObjectId
			If Me.SydadexSql IsNot Nothing Then Return $"item{Me.SydadexSql?.MD5.Left(5)}".NoTranslate
			If Me.Content IsNot Nothing Then Return $"item{Me.Content?.MD5.Left(5)}".NoTranslate

			Return "xx"
		End Get
	End Property

End Class

Public Class TableMarkdownTemplate
	Inherits DefaultMarkdownTemplate
	Public Overrides Function GetMarkdown(obj As ObjectData, engine As EngineContext) As String
		If obj Is Nothing Then Return Nothing

		Return obj.Data.MarkdownTable
	End Function

End Class
