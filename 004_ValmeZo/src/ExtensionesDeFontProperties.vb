' Merges two font property sets into a clone of the first, where each property that is non-null in
' the second overrides it. If one side is null, a clone of the other is returned; if both are
' null, Nothing is returned.
Imports Crono.Sql
Imports System.Runtime.CompilerServices

Public Module ExtensionesDeFontProperties
    <Extension>
    Public Function Combine(prop1 As IFontProperties, prop2 As IFontProperties) As IFontProperties
        If prop1 Is Nothing Then
            If prop2 Is Nothing Then Return Nothing
            Return prop2.CronoClone
        End If
        If prop2 Is Nothing Then
            Return prop1.CronoClone
        End If
        Dim rslt = prop1.CronoClone
        Dim other = prop2.CronoClone
        Dim infos = GetType(IFontProperties).GetProperties
        For Each info In infos
            Dim val = info.GetValue(other)
            If val IsNot Nothing Then
                info.SetValue(rslt, val)
            End If
        Next
        Return rslt
    End Function
End Module
