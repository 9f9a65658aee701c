' WrapPanel that sets a width cap for its items and a MaxWidth for itself from its children. After
' each arrange, and whenever MaxCalculatedWidth changes, RecalculateMaxWidth queues work on the
' dispatcher. That work first sets the read-only MaxItemWidth from the child count. When RowCount
' is above 1, it then sizes MaxWidth from the widest child texts, one for each column of
' ceil(count / RowCount).
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Threading

Namespace Controls
Public Class WrapPanelLimitChildrenSize
    Inherits WrapPanel
#Region " Properties "
    Public Shared ReadOnly RowCountProperty As DependencyProperty = DependencyProperty.Register("RowCount", GetType(Integer), GetType(WrapPanelLimitChildrenSize), New FrameworkPropertyMetadata(3))
    Public Property RowCount As Integer
        Get
            Return GetValue(RowCountProperty)
        End Get
        Set(value As Integer)
            SetValue(RowCountProperty, value)
        End Set
    End Property

    Public Shared ReadOnly StartItemWidthProperty As DependencyProperty = DependencyProperty.Register("StartItemWidth", GetType(Double), GetType(WrapPanelLimitChildrenSize), New FrameworkPropertyMetadata(250.0R))
    Public Property StartItemWidth As Double
        Get
            Return GetValue(StartItemWidthProperty)
        End Get
        Set(value As Double)
            SetValue(StartItemWidthProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' The key stays private, so only RecalculateMaxWidth sets MaxItemWidth while other code can
    ''' still read or bind to it.
    ''' </summary>
    Private Shared ReadOnly MaxItemWidthPropertyKey As DependencyPropertyKey = DependencyProperty.RegisterReadOnly("MaxItemWidth", GetType(Double), GetType(WrapPanelLimitChildrenSize), New FrameworkPropertyMetadata(250.0R))
    Public Shared ReadOnly MaxItemWidthProperty As DependencyProperty = MaxItemWidthPropertyKey.DependencyProperty
    Public Property MaxItemWidth As Double
        Get
            Return GetValue(MaxItemWidthProperty)
        End Get
        Private Set(value As Double)
            SetValue(MaxItemWidthPropertyKey, value)
        End Set
    End Property

    Public Shared ReadOnly MaxCalculatedWidthProperty As DependencyProperty = DependencyProperty.Register("MaxCalculatedWidth", GetType(Double), GetType(WrapPanelLimitChildrenSize), New FrameworkPropertyMetadata(400.0R, Sub(wplcs, e) OnMaxCalculatedWidthPropertyChanged(wplcs, e)))
    Public Property MaxCalculatedWidth As Double
        Get
            Return GetValue(MaxCalculatedWidthProperty)
        End Get
        Set(value As Double)
            SetValue(MaxCalculatedWidthProperty, value)
        End Set
    End Property

    Private Shared Sub OnMaxCalculatedWidthPropertyChanged(wplcs As WrapPanelLimitChildrenSize, e As DependencyPropertyChangedEventArgs)
        wplcs.RecalculateMaxWidth()
    End Sub
#End Region
#Region " Methods "
    Protected Overrides Function ArrangeOverride(finalSize As Size) As Size
        Dim res = MyBase.ArrangeOverride(finalSize)
        ' The recalculation is queued rather than run here, so it takes effect after this arrange
        ' pass returns.
        RecalculateMaxWidth()
        Return res
    End Function

    Private Sub RecalculateMaxWidth()
        Dim panelDispatcher As Dispatcher = Me.Dispatcher
        panelDispatcher.BeginInvoke(
        Sub()
            ' With 6 or more children each item is capped at half StartItemWidth. With the default
            ' 250, 5 children get 250 and 7 get 125.
            If Children.Count < 6 Then
                MaxItemWidth = StartItemWidth
            Else
                MaxItemWidth = StartItemWidth / 2.0
            End If

            ' A RowCount of 1 or less leaves MaxWidth untouched.
            If RowCount > 1 Then
                ' cols is the child count divided by RowCount, rounded up, and only that many of
                ' the widest texts count: 7 children with RowCount 3 give 3.
                Dim cols = CInt(Math.Ceiling(Children.Count / RowCount))
                Dim itemsWidths =
                    (From item As FrameworkElement In Children
                     Let textsWidth = item.GetTextWidth(item.GetAllTextBlocksText)
                     Order By textsWidth Descending
                     Select Math.Min(textsWidth, MaxItemWidth)).ToList.Take(cols)
                ' Each counted item adds 8, and 20 more is added before the MaxCalculatedWidth
                ' cap. Capped widths of 125, 110 and 90 give 325 + 24 = 349, then 369, which is
                ' under the default 400. With no children cols is 0, so MaxWidth becomes 20.
                Dim res = itemsWidths.Sum() + itemsWidths.Count() * 8
                MaxWidth = Math.Min(MaxCalculatedWidth, res + 20)
            End If
        End Sub, DispatcherPriority.Render)
    End Sub
#End Region
End Class
End Namespace
