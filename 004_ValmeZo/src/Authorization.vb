''' <summary>
''' A permission rule as written in headers ("Auth") and catalogs. The rules of an item are
''' read in order and the last one that applies to the user wins.
''' </summary>
<SDL("AUTHORIZATION")>
Public Class Authorization
    Implements IAuthorization

    Public Property Access As AccessType Implements IAuthorization.Access

    Public Property UserName As String Implements IAuthorization.UserName

    Public Sub New()
    End Sub

    Public Sub New(userName As String, access As AccessType)
        Me.UserName = userName
        Me.Access = access
    End Sub

    ''' <summary>
    ''' The rule as ToString writes it in headers: "user access" ("ana R").
    ''' </summary>
    Public Sub New(text As String)
        Me.New(text.Substring(0, text.LastIndexOf(" "c)), [Enum].Parse(Of AccessType)(text.Substring(text.LastIndexOf(" "c) + 1)))
    End Sub

    Public Overrides Function ToString() As String
        Return $"{UserName} {Access}"
    End Function

End Class
