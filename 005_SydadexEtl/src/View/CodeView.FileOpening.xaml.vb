Namespace View

    Partial Public Class CodeView

        ''' <summary>
        ''' Opens the file in its editor tab (or selects the tab already open on it). Commands that
        ''' open a file carry this member's name as their Id.
        ''' </summary>
        Friend Sub OpenInEditor(fi As IO.FileInfo)
            AbrirFichero(fi)
        End Sub

    End Class

End Namespace
