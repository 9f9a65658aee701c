Namespace Global.Crono.Sql
''' <summary>
''' The old name of Sydadex.Sql.DescriptionAttribute.
''' </summary>
<AttributeUsage(AttributeTargets.All, AllowMultiple:=False)>
Public Class DescriptionAttribute
    Inherits Sydadex.Sql.DescriptionAttribute

    ''' <summary>
    ''' Each constructor forwards to the Sydadex.Sql.DescriptionAttribute constructor of the same
    ''' shape, so a lookup for the base attribute also finds this one.
    ''' </summary>
    Public Sub New(description As String)
        MyBase.New(description)
    End Sub

    Public Sub New(resourceType As Type, literalName As String)
        MyBase.New(resourceType, literalName)
    End Sub

    ''' <summary>
    ''' The code is passed on with the resource pair, unchanged.
    ''' </summary>
    Public Sub New(code As String, resourceType As Type, literalName As String)
        MyBase.New(code, resourceType, literalName)
    End Sub

End Class
End Namespace
