' Stand-in for DevExpress WPF Bars: how bar items are shown (plain WPF buttons, check boxes and menu items bound to the items).
Imports System.Windows.Controls.Primitives

Namespace DevExpress.Xpf.Bars

  ''' <summary>Builds the WPF element that shows a bar item, bound to it.</summary>
  Public Module BarItemVisuals

    Private Sub BindCommon(target As FrameworkElement, item As BarItem)
      target.SetBinding(UIElement.IsEnabledProperty, New Binding("IsEnabled") With {.Source = item, .Mode = BindingMode.OneWay})
      target.SetBinding(UIElement.VisibilityProperty, New Binding("IsVisible") With {.Source = item, .Converter = New BooleanToVisibilityConverter()})
      target.Tag = item
    End Sub

    ''' <summary>A button, check box, drop-down, separator or text for a tool bar or ribbon group.</summary>
    Public Function CreateVisual(item As Object) As UIElement
      Dim link = TryCast(item, BarItemLink)
      If link IsNot Nothing Then item = link.Item
      Select Case True
        Case TypeOf item Is BarItemSeparator
          Return New Separator()
        Case TypeOf item Is BarCheckItem
          Dim bi = DirectCast(item, BarCheckItem)
          Dim cb As New ToggleButton
          cb.SetBinding(ContentControl.ContentProperty, New Binding("Content") With {.Source = bi})
          cb.SetBinding(ToggleButton.IsCheckedProperty, New Binding("IsChecked") With {.Source = bi, .Mode = BindingMode.TwoWay})
          AddHandler cb.Click, Sub() bi.RunCommand()
          BindCommon(cb, bi)
          Return cb
        Case TypeOf item Is BarSubItem
          Dim menu As New Menu
          menu.Items.Add(CreateMenuItem(item))
          Return menu
        Case TypeOf item Is BarStaticItem
          Dim tb As New ContentControl
          tb.SetBinding(ContentControl.ContentProperty, New Binding("Content") With {.Source = item})
          BindCommon(tb, DirectCast(item, BarItem))
          Return tb
        Case TypeOf item Is BarLinkContainerItem
          Dim c = DirectCast(item, BarLinkContainerItem)
          Dim ic As New ItemsControl With {.ItemsPanel = New ItemsPanelTemplate(New FrameworkElementFactory(GetType(StackPanel)) With {.Name = Nothing})}
          If c.ItemLinks.Count = 0 Then
            ' Follows ItemLinksSource; a bar item in it, or made by ItemTemplate inside a ContentControl, shows as its element.
            ic.SetBinding(ItemsControl.ItemsSourceProperty, New Binding("ItemLinksSource") With {.Source = c})
            ic.ItemTemplate = c.ItemTemplate
            ic.Resources.Add(New DataTemplateKey(GetType(BarItem)), BarItemTemplate)
          Else
            For Each i In c.ItemLinks
              ic.Items.Add(CreateVisual(i))
            Next
          End If
          Return ic
        Case TypeOf item Is BarItem
          Dim bi = DirectCast(item, BarItem)
          Dim b As New Button
          ' Buttons and toggle buttons show only Content. Glyph is drawn only on menu items,
          ' whereas DevExpress bar items also show their glyph on tool bars and ribbon groups.
          b.SetBinding(ContentControl.ContentProperty, New Binding("Content") With {.Source = bi})
          AddHandler b.Click, Sub() bi.PerformClick()
          BindCommon(b, bi)
          Return b
        Case TypeOf item Is UIElement
          Return DirectCast(item, UIElement)
        Case Else
          Return New ContentControl With {.Content = item}
      End Select
    End Function

    ''' <summary>A menu item (with sub-items for a sub-menu) for a popup menu.</summary>
    Public Function CreateMenuItem(item As Object) As Control
      Dim link = TryCast(item, BarItemLink)
      If link IsNot Nothing Then item = link.Item
      If TypeOf item Is BarItemSeparator Then Return New Separator()
      Dim bi = TryCast(item, BarItem)
      Dim mi As New MenuItem
      If bi Is Nothing Then
        mi.Header = item
        Return mi
      End If
      mi.SetBinding(HeaderedItemsControl.HeaderProperty, New Binding("Content") With {.Source = bi})
      mi.SetBinding(MenuItem.IconProperty, New Binding("Glyph") With {.Source = bi, .Converter = GlyphToImage.Instance})
      BindCommon(mi, bi)
      If TypeOf bi Is BarSubItem Then
        Dim sb = DirectCast(bi, BarSubItem)
        AddHandler mi.SubmenuOpened, Sub(s, e)
                                       If e.OriginalSource IsNot mi Then Return
                                       sb.OnGetItemData()
                                       mi.Items.Clear()
                                       For Each c In sb.Items
                                         mi.Items.Add(CreateMenuItem(c))
                                       Next
                                     End Sub
        For Each c In sb.Items
          mi.Items.Add(CreateMenuItem(c))
        Next
      Else
        If TypeOf bi Is BarCheckItem Then
          mi.SetBinding(MenuItem.IsCheckedProperty, New Binding("IsChecked") With {.Source = bi, .Mode = BindingMode.OneWay})
        End If
        AddHandler mi.Click, Sub(s, e)
                               If e.OriginalSource Is mi Then bi.PerformClick()
                             End Sub
      End If
      Return mi
    End Function

    Private ReadOnly BarItemTemplate As New DataTemplate(GetType(BarItem)) With {.VisualTree = BarItemVisualTree()}
    Private Function BarItemVisualTree() As FrameworkElementFactory
      Dim f As New FrameworkElementFactory(GetType(ContentPresenter))
      f.SetBinding(ContentPresenter.ContentProperty, New Binding() With {.Converter = New BarItemToVisual})
      Return f
    End Function
    Private Class BarItemToVisual
      Implements IValueConverter
      Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As Globalization.CultureInfo) As Object Implements IValueConverter.Convert
        Return CreateVisual(value)
      End Function
      Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As Globalization.CultureInfo) As Object Implements IValueConverter.ConvertBack
        Throw New NotSupportedException()
      End Function
    End Class

    Private Class GlyphToImage
      Implements IValueConverter
      Public Shared ReadOnly Instance As New GlyphToImage
      Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As Globalization.CultureInfo) As Object Implements IValueConverter.Convert
        Dim src = TryCast(value, ImageSource)
        Return If(src Is Nothing, Nothing, New Image With {.Source = src, .Width = 16, .Height = 16})
      End Function
      Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As Globalization.CultureInfo) As Object Implements IValueConverter.ConvertBack
        Throw New NotSupportedException()
      End Function
    End Class
  End Module

  ''' <summary>Shows its bar items as buttons in a row.</summary>
  Public MustInherit Class BarItemsHost
    Inherits ItemsControl
    Public Sub New()
      ItemsPanel = New ItemsPanelTemplate(New FrameworkElementFactory(GetType(WrapPanel)))
    End Sub
    Protected Overrides Function IsItemItsOwnContainerOverride(item As Object) As Boolean
      Return False
    End Function
    Protected Overrides Function GetContainerForItemOverride() As DependencyObject
      Return New ContentPresenter()
    End Function
    Protected Overrides Sub PrepareContainerForItemOverride(element As DependencyObject, item As Object)
      DirectCast(element, ContentPresenter).Content = BarItemVisuals.CreateVisual(item)
    End Sub
  End Class

End Namespace
