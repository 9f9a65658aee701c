' Gives a Location a text description: its file's full name and line number placed into a format
' literal, or "???" when it has no file.
Imports Sydadex
Imports ValmeZo
Imports ValmeZo.Language
Imports Sydadex.Sql

Public Module ExtensoinesDeLocation

    Public Function Descripcion(location As Location)
        If location.File IsNot Nothing Then
            Return String.Format(Literals.ParameterParenthesesLineParameter, location.File.FullName, location.LineNumber)
        Else
            Return "???"
        End If
    End Function

End Module
