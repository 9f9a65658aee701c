' Gives a link one brush for its fill, line stroke and arrowhead stroke.
Imports MindFusion.Diagramming.Wpf
Imports System.Windows.Media

Public Module ExtensionesDeMindFusionDiagramLink

    <Runtime.CompilerServices.Extension>
    Public Sub SetBrush(link As DiagramLink, brush As Brush)
        link.Brush = brush
        link.Stroke = link.Brush
        link.HeadStroke = link.Brush
    End Sub

End Module
