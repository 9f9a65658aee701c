' Settings for the password dialog, with defaults for the label, window title and a 375 by 90
' start size; Information and DefaultValue start empty.
Imports ValmeZo
Imports System.Windows
Namespace Paneles
Public Class PanelPasswordFieldOptions
    Public Property Information As String
    Public Property FieldLabel As String = Language.Literals.PasswordColon
    Public Property DefaultValue As String
    Public Property WindowTitle As String = "Sydadex"
    Public Property StartSize As Size = New Size(375, 90)
End Class
End Namespace
