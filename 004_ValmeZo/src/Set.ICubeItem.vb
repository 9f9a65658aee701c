''' <summary>
''' An ICubeItem whose Expression is Nothing counts as a folder.
''' </summary>
Public Module ExtensionsOfCubeItem

    <Runtime.CompilerServices.Extension>
    Public Function IsFolder(item As ICubeItem) As Boolean
        Return Nothing Is item.Expression
    End Function

End Module
