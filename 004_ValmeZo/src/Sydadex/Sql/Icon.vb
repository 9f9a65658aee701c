Namespace Global.Sydadex.Sql
''' <summary>
''' Images an IconAttribute can name.
''' </summary>
Public Enum Icon
    None = 0
    Shop
End Enum
End Namespace
