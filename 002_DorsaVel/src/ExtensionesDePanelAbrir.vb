' Once an open panel is loaded, this code hooks the ItemsLoaded event of the first PaginaView
' among the panel's logical children. When those items load, it selects the entry that matches the
' panel's first recent file, but only if that file is remote. Control runs from
' RegisterLoadedEvent through RegisterOnItemsLoaded to OnItemsLoaded. The Loaded handler removes
' itself, so the hook is attached once per call.
Imports ValmeZo
Imports Crono.Sql
Imports System.Windows
Imports DorsaVel.Controls

Public Module ExtensionesDePanelAbrir

  <System.Runtime.CompilerServices.Extension()>
  Public Function GetPaginaView(Of T As RecentFile)(op As Controls.IOpenPanel(Of T)) As PaginaView
    ' Returns Nothing when the panel has no PaginaView child.
    Return op.Cast(Of DependencyObject).LogicalTreeChildren(Of PaginaView).FirstOrDefault
  End Function

  <System.Runtime.CompilerServices.Extension()>
  Public Sub RegisterLoadedEvent(Of T As RecentFile)(op As DorsaVel.Controls.IOpenPanel(Of T))
    ' An element that is already loaded will not raise Loaded again, so the items hook is attached
    ' directly.
    If CType(op, FrameworkElement).IsLoaded = True Then
      RegisterOnItemsLoaded(Of T)(op)
    Else
      Dim fe As FrameworkElement = CType(op, FrameworkElement)
      ' The handler is declared before it is assigned so that the lambda can refer to itself and
      ' unsubscribe after its first run.
      Dim onLoaded As RoutedEventHandler = Nothing
      onLoaded = Sub(sender As Object, e As RoutedEventArgs)
                   RemoveHandler fe.Loaded, onLoaded
                   RegisterOnItemsLoaded(Of T)(op)
                 End Sub
      AddHandler fe.Loaded, onLoaded
    End If
  End Sub

  Private Sub RegisterOnItemsLoaded(Of T As RecentFile)(op As DorsaVel.Controls.IOpenPanel(Of T))
    ' The panel must contain a PaginaView by the time it has loaded, because the handler is
    ' attached to the result.
    Dim pvw As DorsaVel.Controls.PaginaView = GetPaginaView(Of T)(op)

    AddHandler pvw.ItemsLoaded, Sub() OnItemsLoaded(Of T)(op)
  End Sub

  <System.Runtime.CompilerServices.Extension()>
  Public Sub OnItemsLoaded(Of T As RecentFile)(op As DorsaVel.Controls.IOpenPanel(Of T))
    If op.RecentFileCollection IsNot Nothing Then
      ' Only the first recent file is examined, and local files leave the selection untouched.
      Dim f As T = op.RecentFileCollection.FirstOrDefault
      If f IsNot Nothing AndAlso f.IsRemote Then
        Dim pvw As DorsaVel.Controls.PaginaView = GetPaginaView(Of T)(op)

        ' Keeps only pages bound to a RegisteredServer. The null-conditional chain can yield
        ' Nothing, which the IsNullOrEmpty check handles.
        Dim pvwItems As List(Of DorsaVel.Controls.PaginaViewItem) = (pvw?.ActualItems?.EmptyIfNull?.Where(Function(item) TypeOf (item.DataContext) Is RegisteredServer)?.ToList)
        If pvwItems.IsNullOrEmpty = False Then

          ' Pairs each page with the first ControlRegisteredServerItems in its visual tree. Pages
          ' without one are dropped on the next line.
          Dim pvwCrsiPair = pvwItems.Select(Function(item) New With {item, .crsi = (item.VisualTreeDescendants(Of DorsaVel.Controls.ControlRegisteredServerItems)).FirstOrDefault})

          Dim crsis As List(Of DorsaVel.Controls.ControlRegisteredServerItems) = (pvwCrsiPair.Where(Function(a) a.crsi IsNot Nothing).Select(Function(a) a.crsi).ToList)

          Dim rss As List(Of RegisteredServer) = (pvwItems.Select(Function(item) CType(item.DataContext, RegisteredServer)).ToList)

          Dim rs As RegisteredServer = Nothing

          For Each crsi In crsis.EmptyIfNull
            ' Searches catalogs for Catalog items and reports otherwise, matching on location.
            Dim fileDef As IFileDefinition = (If(crsi.ItemKind = RegisteredServerItemKind.Catalog, DirectCast(crsi.Server.Catalogs?.AllCatalogs, IEnumerable(Of IFileDefinition)), crsi.Server.Reports?.AllReports).EmptyIfNull.FirstOrDefault(Function([file]) [file].Location.IsSameLocation(f.Location)))

            If fileDef IsNot Nothing Then
              crsi.SelectedItem = fileDef
              ' Every control that has a match gets a selection. rs ends up holding the server of
              ' the last one.
              rs = crsi.Server
            End If
          Next

          ' If nothing matched, rs stays Nothing. Every remaining page has a RegisteredServer
          ' DataContext, so none matches, and the selected page is left unchanged.
          Dim pageItem As Controls.PaginaViewItem = pvwItems.FirstOrDefault(Function(i) i.DataContext Is rs)
          If pageItem IsNot Nothing Then
            pvw.SelectedPage = pageItem
          End If
        End If
      End If
    End If
  End Sub

End Module
