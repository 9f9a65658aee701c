' Builds a Microsoft.Win32.OpenFileDialog configured by OpenFileDialogOptions, and SelectFile
' shows it through FileDialog.Select to return the chosen file.
Imports System.IO
Imports Microsoft.Win32

Public Module OpenFileDialog

    Public Function CreateNew(options As OpenFileDialogOptions) As Microsoft.Win32.OpenFileDialog
        Dim dialog As New Microsoft.Win32.OpenFileDialog
        options.ApplyToDialog(dialog)
        Return dialog
    End Function

    Public Function SelectFile(options As OpenFileDialogOptions) As FileInfo
        Return FileDialog.Select(CreateNew(options))
    End Function

End Module
