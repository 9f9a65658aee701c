Namespace Global.Sydadex.Sql
''' <summary>
''' The main value of a class: written right after its keyword, without a property name
''' (EXECUTE WORKFLOW 'Carga'), and read back from that position.
''' </summary>
<AttributeUsage(AttributeTargets.Property)>
Public Class ContentAttribute
    Inherits Attribute
End Class
End Namespace
