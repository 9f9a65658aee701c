' Flattens a layout tree into its data panels by walking nested items recursively.
Imports Sydadex.Sql
Imports System.Runtime.CompilerServices
Public Module ExtensionesDeLayout

    <Extension()> Public Function DataPanels(ByVal layout As ILayout) As IEnumerable(Of DataPanel)
        ' A layout with its own DataPanel returns just that panel, even if it also has Items.
        If layout.DataPanel IsNot Nothing Then
            Return {CType(layout.DataPanel, DataPanel)}
        ElseIf layout.Items IsNot Nothing Then
            ' Recurses into each child, so panels come out depth-first in item order.
            Return layout.Items.SelectMany(Function(i) i.DataPanels)
        Else
            Return {}
        End If
    End Function

End Module
