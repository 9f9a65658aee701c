' Edits a column's display settings: background color, font, alignment, aggregation, double-click
' action and hyperlink display. The constructor loads a style from a resource dictionary and
' copies the column's values into plain properties. SaveChanges writes them back, and
' CanSaveChanges never blocks.
Imports ValmeZo
Imports Sydadex.Sql
Imports System

Namespace Reports
Public Class PanelColumnStyleDefaultModule
    Inherits PanelColumnModuleBase
    Private _LinkedView As VistasPropiedadesColumna = VistasPropiedadesColumna.ColumnFormat

    Public Property BackgroundColor As System.Windows.Media.Color?
    Public Property FontProperties As FontProperties
    Public Property CellDoubleClickAction As CellDoubleClickAction
    Public Property ShowHyperlink As Boolean
    Public Property AggregationFunction As AggregationTypes
    Public Property Alignment As Alignment
    Protected ReadOnly Column As QueryColumn

    Public Overrides ReadOnly Property LinkedView As VistasPropiedadesColumna
        Get
            Return _LinkedView
        End Get
    End Property

    Public Overrides Sub SaveChanges()
        ' A missing color is saved as Nothing; otherwise the media color is turned back into a
        ' named color.
        Column.BackgroundColor = If(BackgroundColor Is Nothing, Nothing, BackgroundColor.Value.ToNamedColor)
        Column.CellDoubleClickAction = Me.CellDoubleClickAction
        Column.ShowHyperlink = Me.ShowHyperlink
        ' An empty font set is stored as Nothing, so the column keeps no font override.
        If FontProperties.IsEmpty Then
            Column.FontProperties = Nothing
        Else
            Column.FontProperties = CType(Me.FontProperties, IFontProperties)
        End If
        Column.AggregationFunction = Me.AggregationFunction
        Column.Alignment = Me.Alignment
    End Sub

    Public Overrides Function CanSaveChanges() As Boolean
        Return True
    End Function

    Public Sub New(col As QueryColumn)
        MyBase.New()
        ' The style comes from a pack URI. The path must match the dictionary's location in the
        ' DorsaVel assembly, or loading fails.
        Dim mystyle = New System.Windows.ResourceDictionary() With {.Source = New Uri("pack://application:,,,/DorsaVel;component/EditorConsulta/Paneles/PanelColumn/PanelColumnStyleDefaultModuleStyles.xaml", UriKind.Absolute)}
        ' The style is looked up in the dictionary under this class's type as the key.
        Style = CType(mystyle(GetType(PanelColumnStyleDefaultModule)), System.Windows.Style)
        Column = col
        ' A column with no background color gives Nothing here.
        BackgroundColor = col.BackgroundColor?.ToMediaColor
        If col.FontProperties Is Nothing Then
            ' After construction FontProperties is never Nothing, which SaveChanges relies on when
            ' it reads IsEmpty.
            FontProperties = New FontProperties
        Else
            ' The page edits the result of SydadexClone, not col.FontProperties itself, and
            ' SaveChanges writes it back.
            FontProperties = col.FontProperties.SydadexClone
        End If
        Me.Alignment = col.Alignment
        Me.AggregationFunction = col.AggregationFunction
        Me.CellDoubleClickAction = col.CellDoubleClickAction
        Me.ShowHyperlink = col.ShowHyperlink
    End Sub


End Class
End Namespace
