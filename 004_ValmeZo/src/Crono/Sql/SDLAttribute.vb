Namespace Global.Crono.Sql
''' <summary>
''' The old name of Sydadex.Sql.SDLAttribute.
''' </summary>
<AttributeUsage(AttributeTargets.Class Or AttributeTargets.Interface Or AttributeTargets.Struct, Inherited:=False)>
Public Class SDLAttribute
    Inherits Sydadex.Sql.SDLAttribute

    ''' <summary>
    ''' Both constructors forward to Sydadex.Sql.SDLAttribute; with Inherited set to False, types
    ''' derived from a marked type do not carry the mark.
    ''' </summary>
    Public Sub New(name As String)
        MyBase.New(name)
    End Sub

    Public Sub New(name As String, mode As Sydadex.Sql.SerializationModes)
        MyBase.New(name, mode)
    End Sub

End Class
End Namespace
