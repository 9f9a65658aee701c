Imports System.Linq
Imports System.Windows
Imports System.Windows.Data
Imports System.Windows.Media
Imports DevExpress.Xpf.Core
Imports DevExpress.Xpf.Core.Native
Imports DorsaVel.Converters

Namespace Controls
    Partial Public Class TabsResult

        ''' <summary>
        ''' Adds a tab showing <paramref name="content"/>, tagged TabsResultItem.CreateFromData(data) so that
        ''' SelectedTab selects it, right after the tab of <paramref name="afterTab"/> (last when there is none).
        ''' A new Action removes it, as it removes the chart tabs.
        ''' </summary>
        Public Sub AddCustomTab(header As String, data As Object, content As Object, afterTab As TabsResultItem, Optional glyph As ImageSource = Nothing)
            Dim item As New DXTabItem With {.Header = header, .Content = content, .Glyph = glyph, .Tag = TabsResultItem.CreateFromData(data)}
            item.SetBinding(SelectorItemBase(Of DXTabControl, DXTabItem).IsSelectedProperty, New Binding("SelectedTab") With {
                                .Converter = AreEqualConverter.Singleton,
                                .ConverterParameter = item.Tag})
            Dim anchor = FindTab(afterTab)
            _TabControl.Items.Insert(If(anchor Is Nothing, _TabControl.Items.Count, _TabControl.Items.IndexOf(anchor) + 1), item)
        End Sub

        ''' <summary>
        ''' Shows or hides (collapses) the tab tagged <paramref name="tab"/>; nothing when there is no such tab.
        ''' </summary>
        Public Sub SetTabVisibility(tab As TabsResultItem, visible As Boolean)
            Dim item = FindTab(tab)
            If item IsNot Nothing Then item.Visibility = If(visible, Visibility.Visible, Visibility.Collapsed)
        End Sub

        Private Function FindTab(tab As TabsResultItem) As DXTabItem
            If _TabControl Is Nothing Then Return Nothing
            Return _TabControl.Items.OfType(Of DXTabItem).FirstOrDefault(Function(item) tab.Equals(item.Tag))
        End Function

    End Class
End Namespace
