' Reads the Version value under the current user's SOFTWARE\Sydadex key, and gives Nothing when
' that key is absent.
Imports Microsoft.Win32

<Registry(RegistryHive.CurrentUser, "SOFTWARE\Sydadex")>
Public Class CurrentUserRegistryKey
    Inherits RegisterKey(Of CurrentUserRegistryKey)

    Public Shared ReadOnly Property Version As String
        Get
            Return GetValue()
        End Get
    End Property

End Class
