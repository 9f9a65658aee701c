' Copies text or a DataObject to the system clipboard through one private helper, optionally
' confirming with a message.
Imports System.Windows
Imports ValmeZo

Public NotInheritable Class SystemClipboard

    Private Sub New()
    End Sub

    Public Shared Sub Copy(ByVal text As String)
        Copy(text, Nothing)
    End Sub

    Public Shared Sub Copy(ByVal text As String, ByVal successMessage As String)
        CopyObject(text, successMessage)
    End Sub

    Public Shared Sub Copy(ByVal data As DataObject)
        CopyObject(data, Nothing)
    End Sub

    Private Shared Sub CopyObject(ByVal obj As Object, ByVal successMessage As String)
        Try
            ' True keeps the data on the clipboard after the application exits.
            Clipboard.SetDataObject(obj, True)

            If successMessage.IsNotNullOrEmpty Then UserInteraction.Box(successMessage)
        Catch ex As Exception
            ' Failures are reported to the user here and never thrown, so callers need no error
            ' handling.
            UserInteraction.Box(Language.Literals.CouldNotCopyTheInformationToTheClipboard, ex)
        End Try
    End Sub

End Class
