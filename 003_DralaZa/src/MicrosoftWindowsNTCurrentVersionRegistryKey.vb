' Reads the ProductName value under the local machine's Windows NT CurrentVersion key;
' OperatingSystem.FullName puts this name before the OS version string.
Imports Microsoft.Win32

<Registry(RegistryHive.LocalMachine, MicrosoftWindowsNTCurrentVersionRegistryKey.Key)>
Public Class MicrosoftWindowsNTCurrentVersionRegistryKey
    Inherits RegisterKey(Of MicrosoftWindowsNTCurrentVersionRegistryKey)

    Friend Const Key As String = "SOFTWARE\Microsoft\Windows NT\CurrentVersion"

    Public Shared ReadOnly Property ProductName As String
        Get
            Return GetValue()
        End Get
    End Property

End Class
