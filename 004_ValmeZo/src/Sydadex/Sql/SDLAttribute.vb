Namespace Global.Sydadex.Sql
''' <summary>
''' Gives a class or interface its SDL keyword, e.g. &lt;SDL("BULK DATASET")&gt;. The keyword opens the
''' text of every serialized instance and chooses the class again when the text is read.
''' </summary>
<AttributeUsage(AttributeTargets.Class Or AttributeTargets.Interface Or AttributeTargets.Struct, Inherited:=False)>
Public Class SDLAttribute
    Inherits Attribute

    Public ReadOnly Property Name As String
    Public ReadOnly Property Mode As SerializationModes

    Public Sub New(name As String)
        Me.New(name, SerializationModes.Default)
    End Sub

    Public Sub New(name As String, mode As SerializationModes)
        Me.Name = name
        Me.Mode = mode
    End Sub

End Class
End Namespace
