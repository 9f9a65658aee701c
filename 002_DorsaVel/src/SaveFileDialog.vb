' Mirrors the open-dialog module for saving: options configure a new
' Microsoft.Win32.SaveFileDialog, which FileDialog.Select shows. One overload builds the options
' from a single extension.
Imports System.IO
Imports Microsoft.Win32

Public Module SaveFileDialog

    Public Function CreateNew(options As SaveFileDialogOptions) As Microsoft.Win32.SaveFileDialog
        Dim dialog As New Microsoft.Win32.SaveFileDialog
        options.ApplyToDialog(dialog)
        Return dialog
    End Function

    <System.Runtime.CompilerServices.Extension>
    Public Function SelectFile(options As SaveFileDialogOptions) As FileInfo
        Return FileDialog.Select(CreateNew(options))
    End Function

    Public Function SelectFile(ext As Common.FileExtensions) As FileInfo
        ' Only Extensions is set here, so DefaultFileName stays Nothing and the dialog's name box
        ' starts empty.
        Dim x As New SaveFileDialogOptions With {.Extensions = {ext}}
        Return SaveFileDialog.SelectFile(x)
    End Function

End Module
