' Plain pair of a display name and an icon image for binding.
Imports System.Runtime.CompilerServices
Imports System.Windows.Media
Imports ValmeZo

Public Class NameWithIcon

#Region "Properties"

    Public Property Name As String

    Public Property Icon As ImageSource

#End Region

End Class
