' Settings for the folder browser; CallingWindow is not copied onto the dialog but used by
' SelectFolderDialog as owner.
Imports System.IO
Imports System.Windows
Imports Microsoft.Win32

Public Class SelectFolderDialogOptions
    Public Property Title As String
    Public Property InitialDirectory As DirectoryInfo
    Public Property CallingWindow As Window

    Public Sub ApplyToDialog(dialog As WPFFolderBrowser.WPFFolderBrowserDialog)
        dialog.Title = Title
        ' The dialog's initial directory is left untouched when none is given.
        If InitialDirectory IsNot Nothing Then
            dialog.InitialDirectory = InitialDirectory.FullName
        End If
    End Sub
End Class
