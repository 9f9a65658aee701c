' Shows a Win32 file dialog modally and returns the chosen file, or Nothing when cancelled.
Imports System.IO
Imports Microsoft.Win32

Friend Module FileDialog

    Public Function [Select](dialog As Microsoft.Win32.FileDialog) As FileInfo
        If dialog.ShowDialog Then
            Return New FileInfo(dialog.FileName)
        Else
            Return Nothing
        End If
    End Function


End Module
