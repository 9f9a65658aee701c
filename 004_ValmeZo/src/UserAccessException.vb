''' <summary>
''' Access error whose Message is the text passed to the constructor or set last by SetMessage; the
''' parameterless constructor leaves it Nothing.
''' </summary>
Public Class UserAccessException
       Inherits Sql.SydadexException

       Public Sub SetMessage(message As String)
           _Message = message
       End Sub

       Sub New()

       End Sub


       Public Sub New(message As String)
           _Message = message
       End Sub

       Private _Message As String

       Public Overrides ReadOnly Property Message As String
           Get
               Return _Message
           End Get
       End Property

   End Class
