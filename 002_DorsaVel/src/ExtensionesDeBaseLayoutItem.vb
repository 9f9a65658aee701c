' Rebuilds a DevExpress docking layout from an ILayout tree. LoadLayout on an item sets its height
' and width. For a group it then clears the children and creates one child per layout entry: a
' panel from the supplied constructor for terminal entries, a TabbedGroup for tabbed ones, or a
' LayoutGroup otherwise. Each child is added and then recursed into. The manager overload starts
' at LayoutRoot and afterwards activates the first top-level LayoutPanel.
Imports System.Windows
Imports ValmeZo
Imports DevExpress.Xpf.Docking

Public Module ExtensionesDeBaseLayoutItem

#Region " Loaders "

   ''' <summary>
   ''' Typed As Object, so ConvertFromString is called late-bound; size strings such as "Auto", "*"
   ''' or "120" are parsed with the invariant culture.
   ''' </summary>
   Private ReadOnly GridLengthConverter As Object = New GridLengthConverter

   <Runtime.CompilerServices.Extension()>
   Public Sub LoadLayout(manager As DockLayoutManager, layout As ILayout, panelConstructor As Func(Of IPanel, LayoutPanel))
      manager.LayoutRoot.LoadLayout(layout, panelConstructor)
      manager.ActiveDockItem = manager.LayoutRoot.Items.Where(
         Function(p) TypeOf p Is LayoutPanel).FirstOrDefault
   End Sub

   <Runtime.CompilerServices.Extension()>
   Public Sub LoadLayout(item As BaseLayoutItem, layout As ILayout, panelConstructor As Func(Of IPanel, LayoutPanel))
      item.ItemHeight = GridLengthConverter.ConvertFromString(Nothing, Globalization.CultureInfo.InvariantCulture, layout.ItemHeight)
      item.ItemWidth = GridLengthConverter.ConvertFromString(Nothing, Globalization.CultureInfo.InvariantCulture, layout.ItemWidth)
      If TypeOf item Is LayoutGroup Then
         Dim group = DirectCast(item, LayoutGroup)
         group.Orientation = layout.WindowsOrientation
         ' Existing children are removed first, so reloading a group replaces its contents instead
         ' of appending to them.
         group.Items.Clear()
         For Each lay In layout.Items
            Dim child As BaseLayoutItem
            If lay.Orientation = LayoutOrientation.Terminal Then
               child = panelConstructor(lay.DataPanel)
            ElseIf lay.Orientation = LayoutOrientation.Tabbed Then
               child = New TabbedGroup
            Else
               child = New LayoutGroup
            End If
            group.Items.Add(child)
            LoadLayout(child, lay, panelConstructor)
         Next
      End If
   End Sub

   <Runtime.CompilerServices.Extension()>
   Public Function WindowsOrientation(layout As ILayout) As System.Windows.Controls.Orientation
      ' Every orientation other than Horitzontal, including Terminal and Tabbed, maps to Vertical.
      If layout.Orientation = LayoutOrientation.Horitzontal Then
         Return System.Windows.Controls.Orientation.Horizontal
      Else
         Return System.Windows.Controls.Orientation.Vertical
      End If
   End Function

#End Region

#Region " DockItems "

#End Region

End Module
