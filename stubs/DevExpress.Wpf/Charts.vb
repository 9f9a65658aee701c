' Stand-in for DevExpress.Xpf.Charts (DevExpress WPF Charts): the chart model (diagrams, axes, ranges, series, points, legend, titles, palettes) kept as data on a plain control, no chart rendering.
Imports System.Windows.Markup
Imports DevExpress.Xpf.Core.Native

Namespace DevExpress.Xpf.Charts

  Public Enum ScaleType
    Auto
    Qualitative
    Numerical
    DateTime
    TimeSpan
  End Enum
  Public Enum HorizontalPosition
    LeftOutside
    Left
    Center
    Right
    RightOutside
  End Enum
  Public Enum VerticalPosition
    TopOutside
    Top
    Center
    Bottom
    BottomOutside
  End Enum
  Public Enum AxisAlignment
    Near
    Zero
  End Enum

  ''' <summary>A title of a chart or an axis.</summary>
  Public Class TitleBase
    Inherits ContentControl
  End Class
  Public Class Title
    Inherits TitleBase
  End Class
  Public Class AxisTitle
    Inherits TitleBase
  End Class

  ''' <summary>The range of an axis: explicit MinValue/MaxValue.</summary>
  Public Class Range
    Inherits DependencyObject
    Public Property MinValue As Object
    Public Property MaxValue As Object
    Public Property StartSideMargin As Double = Double.NaN
    Public Property EndSideMargin As Double = Double.NaN
    ''' <summary>
    ''' ActualMinValue and ActualMaxValue only hand back what MinValue and MaxValue hold, so with no
    ''' explicit bounds they give Nothing in this stub, unlike DevExpress, which reports the bounds
    ''' it works out from the data.
    ''' </summary>
    Public ReadOnly Property ActualMinValue As Object
      Get
        Return MinValue
      End Get
    End Property
    Public ReadOnly Property ActualMaxValue As Object
      Get
        Return MaxValue
      End Get
    End Property
    Public Sub SetMinMaxValues(min As Object, max As Object)
      MinValue = min
      MaxValue = max
    End Sub
  End Class

  Public Class ScaleOptionsBase
    Inherits DependencyObject
  End Class
  Public Class ContinuousNumericScaleOptions
    Inherits ScaleOptionsBase
    Public Property AutoGrid As Boolean = True
    Public Property GridSpacing As Double = 1
  End Class

  Public Class AxisBase
    Inherits Control
    Public Property Title As AxisTitle
    Public Property WholeRange As Range = New Range()
    Public Property GridLinesVisible As Boolean
    Public Property Interlaced As Boolean
    Public Property NumericScaleOptions As ScaleOptionsBase
    Public Property Alignment As AxisAlignment
    Public Property Visible As Boolean = True
  End Class
  Public Class Axis2D
    Inherits AxisBase
  End Class
  Public Class AxisX2D
    Inherits Axis2D
  End Class
  Public Class AxisY2D
    Inherits Axis2D
    ''' <summary>Attached to a range of a Y axis: whether zero stays inside it.</summary>
    Public Shared ReadOnly AlwaysShowZeroLevelProperty As DependencyProperty = DependencyProperty.RegisterAttached("AlwaysShowZeroLevel", GetType(Boolean), GetType(AxisY2D), New FrameworkPropertyMetadata(True))
  End Class
  Public Class SecondaryAxisY2D
    Inherits AxisY2D
  End Class

  ''' <summary>The area where series are drawn.</summary>
  Public MustInherit Class Diagram
    Inherits Control
    Public ReadOnly Property Series As New ObservableCollection(Of Series)
    Public Property Chart As ChartControl
  End Class

  ''' <summary>Diagram with an argument (X) axis and value (Y) axes.</summary>
  Public Class XYDiagram2D
    Inherits Diagram
    Private _AxisX As AxisX2D
    Private _AxisY As AxisY2D
    Public Property AxisX As AxisX2D
      Get
        Return _AxisX
      End Get
      Set(value As AxisX2D)
        _AxisX = value
      End Set
    End Property
    Public Property AxisY As AxisY2D
      Get
        Return _AxisY
      End Get
      Set(value As AxisY2D)
        _AxisY = value
      End Set
    End Property
    ''' <summary>The X axis in use (created on first use when none was set).</summary>
    Public ReadOnly Property ActualAxisX As AxisX2D
      Get
        If _AxisX Is Nothing Then _AxisX = New AxisX2D()
        Return _AxisX
      End Get
    End Property
    Public ReadOnly Property ActualAxisY As AxisY2D
      Get
        If _AxisY Is Nothing Then _AxisY = New AxisY2D()
        Return _AxisY
      End Get
    End Property
    Public ReadOnly Property SecondaryAxesY As New ObservableCollection(Of SecondaryAxisY2D)
    Public Property Rotated As Boolean
    ''' <summary>Puts a series on a secondary Y axis (Nothing: the primary one).</summary>
    Public Shared Sub SetSeriesAxisY(series As XYSeries2D, axis As SecondaryAxisY2D)
      series.AxisY = axis
    End Sub
  End Class

  ''' <summary>Diagram without axes (pies, funnels, donuts).</summary>
  Public Class SimpleDiagram2D
    Inherits Diagram
    Public Property Dimension As Integer = 3
  End Class

  ''' <summary>A point of a series: argument and value.</summary>
  Public Class SeriesPoint
    Inherits DependencyObject
    Public Sub New()
    End Sub
    Public Sub New(argument As Object, value As Double)
      Me.Argument = Convert.ToString(argument, Globalization.CultureInfo.InvariantCulture)
      Me.Value = value
      If TypeOf argument Is Date Then DateTimeArgument = CDate(argument)
      If argument IsNot Nothing AndAlso IsNumeric(argument) Then NumericalArgument = Convert.ToDouble(argument)
    End Sub
    Public Property Argument As String
    Public Property Value As Double
    Public Property NumericalArgument As Double = Double.NaN
    Public Property DateTimeArgument As Date
    Public Property Tag As Object
    Public Property Brush As Brush
    ''' <summary>The argument as the series' argument scale type reads it.</summary>
    Public ReadOnly Property ActualArgument As Object
      Get
        Select Case Series?.ArgumentScaleType
          Case ScaleType.Numerical : Return NumericalArgument
          Case ScaleType.DateTime : Return DateTimeArgument
          Case Else : Return Argument
        End Select
      End Get
    End Property
    Public Property Series As Series
  End Class

  Public Class SeriesPointCollection
    Inherits ObservableCollection(Of SeriesPoint)
    Private ReadOnly Owner As Series
    Public Sub New(owner As Series)
      Me.Owner = owner
    End Sub
    Protected Overrides Sub InsertItem(index As Integer, item As SeriesPoint)
      item.Series = Owner
      MyBase.InsertItem(index, item)
    End Sub
    Public Sub AddRange(points As IEnumerable(Of SeriesPoint))
      For Each p In points.ToList()
        Add(p)
      Next
    End Sub
  End Class

  ''' <summary>A series: points given directly or read from DataSource through ArgumentDataMember and ValueDataMember.</summary>
  Public MustInherit Class Series
    Inherits Control
    Public Sub New()
      Points = New SeriesPointCollection(Me)
    End Sub
    Public ReadOnly Property Points As SeriesPointCollection
    Public Property ArgumentDataMember As String
    Public Property ValueDataMember As String
    Public Property DisplayName As String
    Public Property ArgumentScaleType As ScaleType = ScaleType.Auto
    Public Property Brush As Brush
    Private _DataSource As Object
    Public Property DataSource As Object
      Get
        Return _DataSource
      End Get
      Set(value As Object)
        _DataSource = value
        LoadPointsFromDataSource()
      End Set
    End Property

    ''' <summary>Fills Points from DataSource (a DataTable, DataView or list) when both data members are set.</summary>
    Public Sub LoadPointsFromDataSource()
      If _DataSource Is Nothing OrElse String.IsNullOrEmpty(ArgumentDataMember) OrElse String.IsNullOrEmpty(ValueDataMember) Then Return
      Dim src = _DataSource
      If TypeOf src Is DataTable Then src = DirectCast(src, DataTable).DefaultView
      Points.Clear()
      For Each row In DirectCast(src, IEnumerable)
        Dim arg = Read(row, ArgumentDataMember)
        Dim v = Read(row, ValueDataMember)
        Points.Add(New SeriesPoint(arg, If(v Is Nothing OrElse TypeOf v Is DBNull, Double.NaN, Convert.ToDouble(v))))
      Next
    End Sub
    Private Shared Function Read(row As Object, member As String) As Object
      If TypeOf row Is DataRowView Then Return DirectCast(row, DataRowView)(member)
      Return TypeDescriptor.GetProperties(row).Find(member, True)?.GetValue(row)
    End Function
  End Class

  Public Interface ISupportStackedGroup
    Property StackedGroup As Object
  End Interface

  Public Class XYSeries
    Inherits Series
  End Class
  Public Class XYSeries2D
    Inherits XYSeries
    ''' <summary>The secondary Y axis of this series (Nothing for the primary axis).</summary>
    Public Property AxisY As SecondaryAxisY2D
  End Class
  Public Class BarSeries2D
    Inherits XYSeries2D
  End Class
  Public Class BarSideBySideSeries2D
    Inherits BarSeries2D
  End Class
  Public Class BarStackedSeries2D
    Inherits BarSeries2D
  End Class
  Public Class BarFullStackedSeries2D
    Inherits BarStackedSeries2D
  End Class
  Public Class BarSideBySideStackedSeries2D
    Inherits BarStackedSeries2D
    Implements ISupportStackedGroup
    Public Property StackedGroup As Object Implements ISupportStackedGroup.StackedGroup
  End Class
  Public Class BarSideBySideFullStackedSeries2D
    Inherits BarFullStackedSeries2D
    Implements ISupportStackedGroup
    Public Property StackedGroup As Object Implements ISupportStackedGroup.StackedGroup
  End Class
  Public Class LineSeries2D
    Inherits XYSeries2D
  End Class
  Public Class LineStepSeries2D
    Inherits LineSeries2D
  End Class
  Public Class SplineSeries2D
    Inherits LineSeries2D
  End Class
  Public Class AreaSeries2D
    Inherits XYSeries2D
  End Class
  Public Class AreaStepSeries2D
    Inherits AreaSeries2D
  End Class
  Public Class AreaStackedSeries2D
    Inherits AreaSeries2D
  End Class
  Public Class AreaFullStackedSeries2D
    Inherits AreaStackedSeries2D
  End Class
  Public Class SplineAreaSeries2D
    Inherits AreaSeries2D
  End Class
  Public Class SplineAreaStackedSeries2D
    Inherits AreaStackedSeries2D
  End Class
  Public Class SplineAreaFullStackedSeries2D
    Inherits AreaFullStackedSeries2D
  End Class
  Public Class BubbleSeries2D
    Inherits XYSeries2D
  End Class
  Public Class FinancialSeries2D
    Inherits XYSeries2D
  End Class
  Public Class StockSeries2D
    Inherits FinancialSeries2D
  End Class
  Public Class CandleStickSeries2D
    Inherits FinancialSeries2D
  End Class
  Public Class PieSeries2D
    Inherits Series
  End Class
  Public Class NestedDonutSeries2D
    Inherits PieSeries2D
    Implements ISupportStackedGroup
    Public Property Group As Object
    Public Property StackedGroup As Object Implements ISupportStackedGroup.StackedGroup
      Get
        Return Group
      End Get
      Set(value As Object)
        Group = value
      End Set
    End Property
  End Class
  Public Class FunnelSeries2D
    Inherits Series
  End Class

  ''' <summary>A marker shape of points.</summary>
  Public MustInherit Class Marker2DModel
    Inherits DependencyObject
    ''' <summary>Every marker kind of this assembly.</summary>
    Public Shared Function GetPredefinedKinds() As IList(Of Marker2DKind)
      ' Only non-abstract subclasses in this stub's own assembly are found, so this yields just
      ' one kind, named Ring, unlike DevExpress, which lists its whole set of predefined marker
      ' shapes.
      Return GetType(Marker2DModel).Assembly.GetTypes().Where(Function(t) t.IsClass AndAlso Not t.IsAbstract AndAlso t.IsSubclassOf(GetType(Marker2DModel))).
        Select(Function(t) New Marker2DKind(t)).ToList()
    End Function
  End Class
  Public Class Marker2DKind
    Public Sub New(type As Type)
      Me.Type = type
      Me.Name = type.Name.Replace("Marker2DModel", "")
    End Sub
    Public ReadOnly Property Type As Type
    Public ReadOnly Property Name As String
  End Class
  Public Class RingMarker2DModel
    Inherits Marker2DModel
  End Class

  ''' <summary>Colours given to series in turn.</summary>
  Public MustInherit Class Palette
    Inherits DependencyObject
    Public ReadOnly Property Colors As New List(Of Color)
    Public MustOverride ReadOnly Property PaletteName As String
  End Class

  ''' <summary>A named palette: six colours around one hue (one family of shades, or hues spread from the base).</summary>
  Public MustInherit Class PredefinedPalette
    Inherits Palette
    Private ReadOnly Name As String
    Protected Sub New(name As String, hue As Double, singleHue As Boolean)
      Me.Name = name
      ' This stub computes the colours from one hue, whereas DevExpress's predefined palettes
      ' carry their own fixed colour sets, so a colour read from Colors here will not match the
      ' vendor's.
      For i = 0 To 5
        If singleHue Then
          Colors.Add(FromHsl(hue, 0.65, 0.3 + i * 0.08))
        Else
          Colors.Add(FromHsl((hue + i * 60) Mod 360, 0.55, 0.5))
        End If
      Next
    End Sub
    Public Overrides ReadOnly Property PaletteName As String
      Get
        Return Name
      End Get
    End Property
    Private Shared Function FromHsl(h As Double, s As Double, l As Double) As Color
      Dim c = (1 - Math.Abs(2 * l - 1)) * s
      Dim x = c * (1 - Math.Abs((h / 60) Mod 2 - 1))
      Dim m = l - c / 2
      Dim r, g, b As Double
      Select Case CInt(Math.Floor(h / 60)) Mod 6
        Case 0 : r = c : g = x : b = 0
        Case 1 : r = x : g = c : b = 0
        Case 2 : r = 0 : g = c : b = x
        Case 3 : r = 0 : g = x : b = c
        Case 4 : r = x : g = 0 : b = c
        Case Else : r = c : g = 0 : b = x
      End Select
      Return Color.FromRgb(CByte((r + m) * 255), CByte((g + m) * 255), CByte((b + m) * 255))
    End Function
  End Class

  Public Class ChameleonPalette
    Inherits PredefinedPalette
    Public Sub New()
      MyBase.New("Chameleon", 0, False)
    End Sub
  End Class
  Public Class DXChartsPalette
    Inherits PredefinedPalette
    Public Sub New()
      MyBase.New("DX Charts", 37, False)
    End Sub
  End Class
  Public Class InaFogPalette
    Inherits PredefinedPalette
    Public Sub New()
      MyBase.New("In a Fog", 74, False)
    End Sub
  End Class
  Public Class NatureColorsPalette
    Inherits PredefinedPalette
    Public Sub New()
      MyBase.New("Nature Colors", 111, False)
    End Sub
  End Class
  Public Class NorthernLightsPalette
    Inherits PredefinedPalette
    Public Sub New()
      MyBase.New("Northern Lights", 148, False)
    End Sub
  End Class
  Public Class OfficePalette
    Inherits PredefinedPalette
    Public Sub New()
      MyBase.New("Office", 185, False)
    End Sub
  End Class
  Public Class PastelKitPalette
    Inherits PredefinedPalette
    Public Sub New()
      MyBase.New("Pastel Kit", 222, False)
    End Sub
  End Class
  Public Class TerracottaPiePalette
    Inherits PredefinedPalette
    Public Sub New()
      MyBase.New("Terracotta Pie", 259, False)
    End Sub
  End Class
  Public Class TheTreesPalette
    Inherits PredefinedPalette
    Public Sub New()
      MyBase.New("The Trees", 296, False)
    End Sub
  End Class
  Public Class Office2013Palette
    Inherits PredefinedPalette
    Public Sub New()
      MyBase.New("Office 2013", 333, False)
    End Sub
  End Class
  Public Class BlueWarmPalette
    Inherits PredefinedPalette
    Public Sub New()
      MyBase.New("Blue Warm", 200, True)
    End Sub
  End Class
  Public Class BluePalette
    Inherits PredefinedPalette
    Public Sub New()
      MyBase.New("Blue", 210, True)
    End Sub
  End Class
  Public Class BlueIIPalette
    Inherits PredefinedPalette
    Public Sub New()
      MyBase.New("Blue II", 220, True)
    End Sub
  End Class
  Public Class BlueGreenPalette
    Inherits PredefinedPalette
    Public Sub New()
      MyBase.New("Blue Green", 180, True)
    End Sub
  End Class
  Public Class GreenPalette
    Inherits PredefinedPalette
    Public Sub New()
      MyBase.New("Green", 120, True)
    End Sub
  End Class
  Public Class GreenYellowPalette
    Inherits PredefinedPalette
    Public Sub New()
      MyBase.New("Green Yellow", 90, True)
    End Sub
  End Class
  Public Class YellowPalette
    Inherits PredefinedPalette
    Public Sub New()
      MyBase.New("Yellow", 55, True)
    End Sub
  End Class
  Public Class YellowOrangePalette
    Inherits PredefinedPalette
    Public Sub New()
      MyBase.New("Yellow Orange", 45, True)
    End Sub
  End Class
  Public Class OrangePalette
    Inherits PredefinedPalette
    Public Sub New()
      MyBase.New("Orange", 30, True)
    End Sub
  End Class
  Public Class OrangeRedPalette
    Inherits PredefinedPalette
    Public Sub New()
      MyBase.New("Orange Red", 20, True)
    End Sub
  End Class
  Public Class RedOrangePalette
    Inherits PredefinedPalette
    Public Sub New()
      MyBase.New("Red Orange", 12, True)
    End Sub
  End Class
  Public Class RedPalette
    Inherits PredefinedPalette
    Public Sub New()
      MyBase.New("Red", 0, True)
    End Sub
  End Class
  Public Class RedVioletPalette
    Inherits PredefinedPalette
    Public Sub New()
      MyBase.New("Red Violet", 330, True)
    End Sub
  End Class
  Public Class VioletPalette
    Inherits PredefinedPalette
    Public Sub New()
      MyBase.New("Violet", 280, True)
    End Sub
  End Class
  Public Class VioletIIPalette
    Inherits PredefinedPalette
    Public Sub New()
      MyBase.New("Violet II", 290, True)
    End Sub
  End Class
  Public Class MarqueePalette
    Inherits PredefinedPalette
    Public Sub New()
      MyBase.New("Marquee", 205, False)
    End Sub
  End Class
  Public Class SlipstreamPalette
    Inherits PredefinedPalette
    Public Sub New()
      MyBase.New("Slipstream", 242, False)
    End Sub
  End Class

  ''' <summary>The legend of a chart.</summary>
  Public Class Legend
    Inherits Control
    Public Property HorizontalPosition As HorizontalPosition = HorizontalPosition.RightOutside
    Public Property VerticalPosition As VerticalPosition = VerticalPosition.Top
    Public Property Orientation As Orientation = Orientation.Vertical
  End Class

  ''' <summary>The chart: a diagram with series, a legend, titles and a palette.</summary>
  Public Class ChartControl
    Inherits Control
    Private _Diagram As Diagram
    Public Property Diagram As Diagram
      Get
        Return _Diagram
      End Get
      Set(value As Diagram)
        _Diagram = value
        If value IsNot Nothing Then value.Chart = Me
      End Set
    End Property
    Public Property Legend As Legend
    Public ReadOnly Property Titles As New ObservableCollection(Of Title)
    Public Property Palette As Palette
    Public Property DataSource As Object
    Private InitCount As Integer
    Public Overloads Sub BeginInit()
      InitCount += 1
    End Sub
    ''' <summary>Ends an update: series with data members reload their points.</summary>
    Public Overloads Sub EndInit()
      InitCount = Math.Max(0, InitCount - 1)
      If InitCount = 0 AndAlso Diagram IsNot Nothing Then
        For Each s In Diagram.Series
          If s.DataSource Is Nothing AndAlso DataSource IsNot Nothing Then s.DataSource = DataSource Else s.LoadPointsFromDataSource()
        Next
      End If
    End Sub
  End Class

End Namespace
