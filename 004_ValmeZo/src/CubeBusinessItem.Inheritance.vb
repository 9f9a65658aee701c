Imports Sydadex.Sql
Imports ValmeZo.Language

''' <summary>
''' The constructor building the item from its cube column is in cubeBusinessItem.vb.
''' </summary>
Partial Public Class CubeBusinessItem
    Inherits CommonBusinessItem

End Class
