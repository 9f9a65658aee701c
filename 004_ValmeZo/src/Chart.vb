' Describes a chart as header, legend, four optional axes, an argument column and a list of
' series, with values read from each Data element by column name. The axis helpers depend on
' IsHorizontal: once any serie is horizontal, arguments move to the Y axis and measures to the X
' axes. The small classes after Chart hold axis, legend, header and serie settings, and ChartAxis
' and ChartSerie share the "y"/"y2" ids so that a serie can be matched to its axis.
Imports Sydadex.Sql

Partial Public Class Chart
    Inherits ObjectData

    Public Property Header As ChartHeader
    Public Property Legend As ChartLegend
    Public Property XAxis As ChartAxis
    Public Property YAxis As ChartAxis
    Public Property XSecondaryAxis As ChartAxis
    Public Property YSecondaryAxis As ChartAxis

    Public Property Argument As ChartArgument
    Public Property Series As List(Of ChartSerie)

    ''' <summary>
    ''' Excluded from JSON and rebuilt on every read, so changes to Data or Series show up on the
    ''' next access.
    ''' </summary>
    <System.Text.Json.Serialization.JsonIgnore>
    Public ReadOnly Property Table As DataTable
        Get
            Dim resultTable As New DataTable
            ' The argument is always the first column, followed by one Object column per serie in
            ' Series order. A serie named like the argument or like another serie makes
            ' Columns.Add throw a duplicate-name error.
            resultTable.Columns.Add(Argument.Name, GetType(System.Object))
            For Each serie In Series
                resultTable.Columns.Add(serie.Name, GetType(System.Object))
            Next

            For Each element In Data
                Dim row = resultTable.NewRow
                ' Each cell is copied from the Data element by column name, so each element must
                ' answer every column name.
                For Each column As DataColumn In resultTable.DataColumns
                    row(column) = element(column.ColumnName)
                Next
                resultTable.Rows.Add(row)
            Next
            Return resultTable
        End Get
    End Property

    Public Function GetSerieValues(serieName As String) As List(Of System.Object)
        ' Returns one value per Data element, in Data order, including Nothing values.
        Return (From item In Data Select item(serieName)).ToList
    End Function

    Public ReadOnly Property IsPie As Boolean
        Get
            Return SerieSubtype.IsPie
        End Get
    End Property

    Public ReadOnly Property IsStacked As Boolean
        Get
            Return SerieSubtype.IsStacked
        End Get
    End Property

    Public ReadOnly Property IsFullStacked As Boolean
        Get
            Return SerieSubtype.IsFullStacked
        End Get
    End Property

    Public Property SerieSubtype As ChartSerieSubtype

    Public Function ArgumentAxis() As ChartAxis
        ' Horizontal charts swap roles. For example, with one horizontal bar serie, arguments go
        ' on YAxis and measures on XAxis and XSecondaryAxis.
        If IsHorizontal Then
            Return YAxis
        Else
            Return XAxis
        End If
    End Function

    Public Function MeasureAxis() As IEnumerable(Of ChartAxis)
        If IsHorizontal Then
            ' Missing axes are dropped by SkipNulls. If only the secondary axis is set, it becomes
            ' the first item, so PrimaryMeasureAxis returns it and SecondaryMeasureAxis returns
            ' Nothing.
            Return {XAxis, XSecondaryAxis}.SkipNulls
        Else
            Return {YAxis, YSecondaryAxis}.SkipNulls
        End If
    End Function

    Public Function SecondaryMeasureAxis() As ChartAxis
        Return MeasureAxis.Skip(1).FirstOrDefault
    End Function

    Public Function PrimaryMeasureAxis() As ChartAxis
        Return MeasureAxis.FirstOrDefault
    End Function

    Public ReadOnly Property IsHorizontal As Boolean
        Get
            ' An empty Series list gives False, which leaves the chart vertical.
            Return Series.Any(Function(s) s.IsHoritontal)
        End Get
    End Property
End Class

Public Class ChartHeader
    Public Property Title As String
    Public Property Subtitle As String
    Public Property FontSize As Integer?

End Class

Public Class ChartLegend
    Public Property FullPosition As ItemFullPosition
    Public Property Visible As Boolean

    Public ReadOnly Property Position As ItemPosition
        Get
            ' Both read-only positions are taken from FullPosition, which is the only stored
            ' value.
            Return FullPosition.Position
        End Get
    End Property

    Public ReadOnly Property AlignmentPosition As ItemPositionAlignment
        Get
            Return FullPosition.Alignment
        End Get
    End Property

End Class

Public Class ChartAxis
    ''' <summary>
    ''' These ids are also returned by ChartSerie.AxisId, which ties a serie to the axis with the
    ''' same id.
    ''' </summary>
    Friend Const PrimaryAxisId = "y"
    Friend Const SecondaryAxisId = "y2"

    Public Property Subtype As ChartSerieSubtype
    Public Property Name As String
    Public Property IsPrimary As Boolean
    ''' <summary>
    ''' Axes are visible unless they are turned off.
    ''' </summary>
    Public Property Visible As Boolean = True
    Public Property GridVisible As Boolean
    Public Property BegintAtZero As Boolean?
    Public Property Max As Double?
    Public Property Min As Double?

    Public Property [Step] As Double?

    Public Function Id() As String
        If Not IsPrimary Then
            Return SecondaryAxisId
        Else
            Return PrimaryAxisId
        End If
    End Function

    Public ReadOnly Property ShowZero As Boolean
        Get
            ' An explicit BegintAtZero always wins. Without it, zero is shown for bar type,
            ' stacked or area subtypes. For example, an unstacked spline line with no setting
            ' gives False.
            If BegintAtZero.HasValue Then
                Return BegintAtZero.Value
            Else
                If Subtype.SerieType = ChartSerieType.Bar Or
               Subtype.IsStacked Or
               Subtype.IsArea Then
                    Return True
                End If
            End If
            Return False
        End Get
    End Property


End Class

Public Class ChartArgument
    Public Property Name As String
End Class

Public Class ChartSerie
    Public Property Name As String
    Public Property Stack As String
    Public ReadOnly Property Type As ChartSerieType
        Get
            Return Subtype.SerieType
        End Get
    End Property

    Public Property Subtype As ChartSerieSubtype

    Public Function AxisId() As String
        ' "y2" is returned only when SecondaryAxis is True, which matches ChartAxis.Id for a
        ' non-primary axis.
        If Not SecondaryAxis Then
            Return ChartAxis.PrimaryAxisId
        Else
            Return ChartAxis.SecondaryAxisId
        End If
    End Function

    Public Property SecondaryAxis As Boolean

    Public ReadOnly Property IsAreaSerie As Boolean
        Get
            Return Subtype.IsArea
        End Get
    End Property

    Public ReadOnly Property IsSpline As Boolean
        Get
            Return Subtype.IsSpline
        End Get
    End Property

    Public ReadOnly Property IsHoritontal As Boolean
        Get
            Return Subtype.IsHoritontal
        End Get
    End Property

End Class
