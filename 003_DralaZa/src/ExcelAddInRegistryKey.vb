' Reads and writes the LoadBehavior value of the current user's Excel add-in key; the property
' name is also the registry value name.
Imports Microsoft.Win32

<Registry(RegistryHive.CurrentUser, "Software\Microsoft\Office\Excel\Addins\SydadexExcelAddIn")>
Public Class ExcelAddInRegistryKey
    Inherits RegisterKey(Of ExcelAddInRegistryKey)

    Public Shared Property LoadBehavior As Integer
        Get
            Return GetValue()
        End Get
        Set(value As Integer)
            SetValue(value)
        End Set
    End Property

End Class
