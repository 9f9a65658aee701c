Namespace Global.Sydadex.Sql

    ''' <summary>
    ''' Marks a member that the visual editors do not offer yet (it works from code and scripts).
    ''' </summary>
    <AttributeUsage(AttributeTargets.All, Inherited:=False)>
    Public NotInheritable Class VisNotImplementedAttribute
        Inherits Attribute
    End Class

End Namespace
