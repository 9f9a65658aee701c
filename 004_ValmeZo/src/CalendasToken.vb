Imports Sydadex.API.Calendas

''' <summary>
''' Plain holder that supplies a token string through ICalendasToken.
''' </summary>
Public Class CalendasToken
    Implements ICalendasToken

    Public Property Token As String Implements ICalendasToken.Token
End Class
