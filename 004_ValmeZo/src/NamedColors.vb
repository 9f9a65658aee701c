''' <summary>
''' Known colours as NamedColor.
''' </summary>
Public MustInherit Class NamedColors
    Implements Sydadex.Sql.IStatic

    Public Shared ReadOnly Property White As NamedColor
        Get
            Return New NamedColor(NameOf(White))
        End Get
    End Property

End Class
