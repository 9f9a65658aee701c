Namespace Global.Sydadex.Sql
''' <summary>
''' The group an engine action (or property) is listed under, e.g. "Bulk" or "Ejecución".
''' </summary>
<AttributeUsage(AttributeTargets.All)>
Public Class CategoryAttribute
    Inherits System.ComponentModel.CategoryAttribute

    Public Sub New(category As String)
        MyBase.New(category)
    End Sub

End Class
End Namespace
