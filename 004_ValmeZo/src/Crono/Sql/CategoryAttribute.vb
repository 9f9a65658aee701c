Namespace Global.Crono.Sql
''' <summary>
''' The old name of Sydadex.Sql.CategoryAttribute.
''' </summary>
<AttributeUsage(AttributeTargets.All)>
Public Class CategoryAttribute
    Inherits Sydadex.Sql.CategoryAttribute

    Public Sub New(category As String)
        MyBase.New(category)
    End Sub

End Class
End Namespace
