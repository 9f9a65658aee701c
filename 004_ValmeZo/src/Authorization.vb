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

    Public Overrides Function ToString() As String
        Return $"{UserName} {Access}"
    End Function

End Class
