Namespace Global.Sydadex.Sql
    ''' <summary>
    ''' Marks a class written as a plain string: it is built from the text by its String
    ''' constructor and converts back with a widening CType.
    ''' </summary>
    <AttributeUsage(AttributeTargets.Class Or AttributeTargets.Struct, Inherited:=True)>
    Public Class StringWideningAttribute
        Inherits Attribute
    End Class
End Namespace
