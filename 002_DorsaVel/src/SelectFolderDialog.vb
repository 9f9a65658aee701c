' Builds a WPF folder browser from options, shows it modally, owned by the calling window when one
' is given, and returns the chosen folder only if it exists.
Imports System.IO
Imports System.Windows
Imports Sydadex.Sql
Imports Microsoft.Win32
Imports WPFFolderBrowser

Public Module SelectFolderDialog

    Public Function CreateNew(options As SelectFolderDialogOptions) As WPFFolderBrowserDialog
        Dim dialog As New WPFFolderBrowserDialog
        options.ApplyToDialog(dialog)
        Return dialog
    End Function

    ''' <summary>
    ''' Returns Nothing when the dialog is cancelled, yields an empty path, or names a folder that
    ''' does not exist.
    ''' </summary>
    Public Function SelectFolder(options As SelectFolderDialogOptions) As DirectoryInfo


        Dim dialog As WPFFolderBrowser.WPFFolderBrowserDialog = CreateNew(options)
        ' AndAlso skips reading FileName when the dialog was not confirmed.
        Dim result = ShowDialogSelectingMode(dialog, options.CallingWindow) AndAlso dialog.FileName.NotIsNullOrEmpty()
        If result Then
            Dim directory = New DirectoryInfo(dialog.FileName)
            If directory.Exists Then
                Return directory
            End If
        End If

        Return Nothing
    End Function

    ''' <summary>
    ''' With a window the dialog is shown owned by it; otherwise it is shown without an owner.
    ''' </summary>
    Private Function ShowDialogSelectingMode(folderBrowser As WPFFolderBrowserDialog, window As Window) As Boolean
        If window Is Nothing Then
            Return folderBrowser.ShowDialog().Value
        Else
            Return folderBrowser.ShowDialog(window).Value
        End If
    End Function
End Module
