' Reads the integer Release value of the .NET Framework 4 Full setup key, which OperatingSystem
' maps to version names.
Imports Microsoft.Win32

<Registry(RegistryHive.LocalMachine, "SOFTWARE\Microsoft\NET Framework Setup\NDP\v4\Full")>
Public Class NetFrameworkRegistryKey
    Inherits RegisterKey(Of NetFrameworkRegistryKey)

    Public Shared ReadOnly Property Release As Integer
        Get
            Return GetValue()
        End Get
    End Property

End Class
