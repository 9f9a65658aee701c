Imports System.Runtime.CompilerServices
Imports Sydadex.Sql

Public Module ExtensionesDeAuthenticationMode

    ''' <summary>
    ''' Sydadex mode needs a current web token. Any other mode, or no token, yields Nothing.
    ''' </summary>
    <Extension> Public Function User(authMode As SydadexAuthenticationMode) As AuthenticatedUser
        If authMode = SydadexAuthenticationMode.Windows Then
            Return Device.CurrentWindowsUser
        ElseIf authMode = SydadexAuthenticationMode.Sydadex And WebToken.Current IsNot Nothing Then
            Return WebToken.Current?.User
        Else
            Return Nothing
        End If
    End Function

    <Extension> Public Function HasReadAccess(accesType As AccessType) As Boolean
        ' Only All and Read grant read access.
        Return accesType = AccessType.All Or accesType = AccessType.R
    End Function

End Module
