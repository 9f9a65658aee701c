' A DescriptionAttribute subtype that only hands its description to the base.
Imports Sydadex.Sql

Public Class NonTranslatableDescriptionAttribute
    Inherits DescriptionAttribute

    Sub New(description As String)
        MyBase.New(description)
    End Sub

End Class
