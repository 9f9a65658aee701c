''' <summary>
''' Encapsula los parámetros para enviar una petición de consulta en Sydadex Sql por POST
''' </summary>
''' <remarks></remarks>
Public Class QueryRequest
  ''' <summary>
  ''' The parameterless constructor leaves SydadexSql as Nothing until it is set.
  ''' </summary>
  Public Sub New()
  End Sub
  Public Sub New(sql As String)
    Me.SydadexSql = sql
  End Sub
  Public Property SydadexSql As String
End Class
