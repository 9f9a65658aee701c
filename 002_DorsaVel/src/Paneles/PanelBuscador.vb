Imports System.Collections

Namespace Paneles
''' <summary>
''' Search box over a collection (FiltroControlado): while text is typed, the collection's default view
''' shows only the items whose text contains it (case-insensitive). With BusquedaCambiaDisenioControles the
''' box is highlighted while a filter is active.
''' </summary>
Public Class PanelBuscador
    Inherits UserControl

    ''' <summary>
    ''' When the collection changes, the old view's filter is removed and the current text is
    ''' applied to the new view.
    ''' </summary>
    Public Shared ReadOnly FiltroControladoProperty As DependencyProperty = DependencyProperty.Register("FiltroControlado", GetType(IEnumerable), GetType(PanelBuscador), New FrameworkPropertyMetadata(Nothing, AddressOf OnFiltroControladoChanged))
    ''' <summary>
    ''' True by default, so the box is highlighted unless this is turned off.
    ''' </summary>
    Public Shared ReadOnly BusquedaCambiaDisenioControlesProperty As DependencyProperty = DependencyProperty.Register("BusquedaCambiaDisenioControles", GetType(Boolean), GetType(PanelBuscador), New FrameworkPropertyMetadata(True))

    Private ReadOnly Texto As New TextBox With {.Margin = New Thickness(2)}
    ''' <summary>
    ''' GetDefaultView returns the same view for the same collection to every control bound to it
    ''' without its own view. The filter therefore also hides items in those other lists.
    ''' </summary>
    Private Vista As ComponentModel.ICollectionView

    Public Sub New()
        ' The filter is rebuilt on every keystroke.
        AddHandler Texto.TextChanged, Sub() Filtrar()
        Content = Texto
    End Sub

    Public Property FiltroControlado As IEnumerable
        Get
            Return GetValue(FiltroControladoProperty)
        End Get
        Set(value As IEnumerable)
            SetValue(FiltroControladoProperty, value)
        End Set
    End Property

    Public Property BusquedaCambiaDisenioControles As Boolean
        Get
            Return GetValue(BusquedaCambiaDisenioControlesProperty)
        End Get
        Set(value As Boolean)
            SetValue(BusquedaCambiaDisenioControlesProperty, value)
        End Set
    End Property

    Private Sub Filtrar()
        Dim text = Texto.Text
        If Vista IsNot Nothing Then
            ' Empty text removes the filter instead of setting one that matches everything.
            If String.IsNullOrEmpty(text) Then
                Vista.Filter = Nothing
            Else
                ' An item that is Nothing is matched as "". With text "cli", an item whose text is
                ' "Client" gives IndexOf 0 and is shown, while "Server" gives -1 and is hidden.
                Vista.Filter = Function(item) If(item?.ToString, "").IndexOf(text, StringComparison.OrdinalIgnoreCase) >= 0
            End If
        End If
        ' When this is False, the background is not touched at all.
        If BusquedaCambiaDisenioControles Then
            ' ClearValue brings back the styled or default background instead of setting a fixed
            ' colour.
            If String.IsNullOrEmpty(text) Then Texto.ClearValue(TextBox.BackgroundProperty) Else Texto.Background = System.Windows.Media.Brushes.LightYellow
        End If
    End Sub

    Private Shared Sub OnFiltroControladoChanged(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
        Dim p = DirectCast(d, PanelBuscador)
        ' The filter is removed from the old view so that other controls showing the old
        ' collection are not left filtered.
        If p.Vista IsNot Nothing Then p.Vista.Filter = Nothing
        ' With no collection there is no view, and typing then changes only the highlight.
        p.Vista = If(e.NewValue Is Nothing, Nothing, CollectionViewSource.GetDefaultView(e.NewValue))
        p.Filtrar()
    End Sub
End Class
End Namespace
