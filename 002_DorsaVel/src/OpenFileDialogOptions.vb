Public Class OpenFileDialogOptions
    Inherits FileDialogOptions(Of Microsoft.Win32.OpenFileDialog)

    ''' <summary>
    ''' Defaults to requiring an existing file; a caller must set this to False to allow typed names
    ''' that don't exist yet.
    ''' </summary>
    Public Sub New()
        CheckFileExists = True
    End Sub

    Public Property IsMultiselect As Boolean

    Public Property CheckFileExists As Boolean

    ''' <summary>
    ''' The file name preset in the dialog's name box, as SaveFileDialogOptions has it.
    ''' </summary>
    Public Property DefaultFileName As String

    ''' <summary>
    ''' The base settings go first, so the open-specific values below are applied last.
    ''' </summary>
    Friend Overrides Sub ApplyToDialog(dialog As Microsoft.Win32.OpenFileDialog)
        MyBase.ApplyToDialog(dialog)
        dialog.Multiselect = IsMultiselect
        dialog.CheckFileExists = CheckFileExists
        dialog.FileName = DefaultFileName
    End Sub

End Class
