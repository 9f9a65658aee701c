' Stand-in for WPFFolderBrowser.WPFFolderBrowserDialog (WPFFolderBrowser): a folder dialog over the WPF OpenFolderDialog.
Namespace WPFFolderBrowser
  Public Class WPFFolderBrowserDialog
    Public Property Title As String
    Public Property InitialDirectory As String
    ''' <summary>The chosen folder.</summary>
    Public Property FileName As String
    Public Function ShowDialog() As Boolean?
      Return ShowDialog(Nothing)
    End Function
    Public Function ShowDialog(owner As System.Windows.Window) As Boolean?
      Dim dlg As New Microsoft.Win32.OpenFolderDialog With {.Title = Title, .InitialDirectory = InitialDirectory, .FolderName = FileName}
      Dim result = If(owner Is Nothing, dlg.ShowDialog(), dlg.ShowDialog(owner))
      If result = True Then FileName = dlg.FolderName
      Return result
    End Function
  End Class
End Namespace
