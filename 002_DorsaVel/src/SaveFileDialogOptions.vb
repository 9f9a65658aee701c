''' <summary>
''' Adds a preset file name to the shared dialog options; ApplyToDialog applies the base settings
''' first and then writes FileName.
''' </summary>
Public Class SaveFileDialogOptions
    Inherits FileDialogOptions(Of Microsoft.Win32.SaveFileDialog)

    Public Property DefaultFileName As String

    Friend Overrides Sub ApplyToDialog(dialog As Microsoft.Win32.SaveFileDialog)
        MyBase.ApplyToDialog(dialog)
        dialog.FileName = DefaultFileName
    End Sub

End Class
