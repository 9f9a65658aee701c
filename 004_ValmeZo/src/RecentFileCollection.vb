' Keeps an observable list of recent files in which pinned items come first, in the order they
' were pinned, followed by unpinned items sorted newest date first. PinnedCollection and
' UnpinnedCollection mirror those two segments. The insert, remove and clear overrides keep the
' mirrors in step and subscribe to each item's pin and date events. Those handlers then move the
' item inside both the main list and its mirror.
Imports Sydadex.Sql

''' <summary>
''' Lista ordenable de ficheros recientes, una para ficheros recientes anclados y otro para no anclados.
''' </summary>
''' <remarks></remarks>
Public Class RecentFileCollection(Of T As RecentFile)
  Inherits ObjectModel.ObservableCollection(Of T)
  Implements IRecentFileCollection

  Public Sub New()
  End Sub
  Public Sub New(recentFiles As IEnumerable(Of T))
    ' Each item goes through the InsertItem override, so the order is rebuilt whatever order the
    ' input has.
    recentFiles.ForEach(Sub(item) MyBase.Add(item))
  End Sub

  Protected Overrides Sub InsertItem(index As Integer, item As T)
    If item.Pinned Then
      ' The requested index is ignored. Example: with 2 pinned and 3 unpinned items, a new
      ' unpinned item with the newest date gets order 0 and lands at index 2.
      MyBase.InsertItem(Me.PinnedCollection.Count, item)
      Me.PinnedCollection.Add(item)
    Else
      Dim unpinnedIndex = OrdenEnNoAnclados(item)
      MyBase.InsertItem(Me.PinnedCollection.Count + unpinnedIndex, item)
      Me.UnpinnedCollection.Insert(unpinnedIndex, item)
    End If
    item.ParentCollection = Me
    AddHandler item.AncladoCambiado, AddressOf OnRecienteAncladoCambiado
    AddHandler item.FechaCambiada, AddressOf OnRecienteFechaCambiada
  End Sub

  Protected Overrides Sub RemoveItem(index As Integer)
    Dim item = MyBase.Items(index)
    MyBase.RemoveItem(index)
    If item.Pinned Then
      Me.PinnedCollection.Remove(item)
    Else
      Me.UnpinnedCollection.Remove(item)
    End If
    RemoveHandler item.AncladoCambiado, AddressOf OnRecienteAncladoCambiado
    RemoveHandler item.FechaCambiada, AddressOf OnRecienteFechaCambiada
  End Sub

  Protected Overrides Sub ClearItems()
    For Each item As T In MyBase.Items
      RemoveHandler item.AncladoCambiado, AddressOf OnRecienteAncladoCambiado
      RemoveHandler item.FechaCambiada, AddressOf OnRecienteFechaCambiada
    Next
    MyBase.ClearItems()
    Me.PinnedCollection.Clear()
    Me.UnpinnedCollection.Clear()
  End Sub

  Private Sub OnRecienteAncladoCambiado(ar As RecentFile)
    Dim arIdx = MyBase.IndexOf(ar)
    ' The events fire on every set, even when the value is unchanged. An item that is already in
    ' the matching segment stays where it is.
    If ar.Pinned = Me.PinnedCollection.Contains(ar) Then Return
    If ar.Pinned Then
      ' Index PinnedCollection.Count, taken before the Add, is the slot just past the current
      ' pinned segment.
      Me.Move(arIdx, Me.PinnedCollection.Count)
      Me.UnpinnedCollection.Remove(ar)
      Me.PinnedCollection.Add(ar)
    Else
      Me.PinnedCollection.Remove(ar)
      Dim unpinnedIndex = Me.OrdenEnNoAnclados(ar)
      Me.UnpinnedCollection.Insert(unpinnedIndex, ar)
      Me.Move(arIdx, Me.PinnedCollection.Count + unpinnedIndex)
    End If
  End Sub

  Private Function OrdenEnNoAnclados(ar As RecentFile) As Integer
    Dim list As New List(Of T)(UnpinnedCollection)
    If Not list.Contains(ar) Then list.Add(ar)
    ' OrderByDescending is stable, so an item whose date equals others is placed after them.
    Return list.OrderByDescending(Function(item) item.Date).ToList.IndexOf(ar)
  End Function

  Private Sub OnRecienteFechaCambiada(ar As RecentFile)
    If Not ar.Pinned Then
      Dim orden = OrdenEnNoAnclados(ar)
      UnpinnedCollection.Move(UnpinnedCollection.IndexOf(ar), orden)
      Me.Move(MyBase.IndexOf(ar), Me.PinnedCollection.Count + orden)
    End If
  End Sub

  Public ReadOnly Property PinnedCollection As New ObjectModel.ObservableCollection(Of T)
  Public ReadOnly Property UnpinnedCollection As New ObjectModel.ObservableCollection(Of T)

  Private ReadOnly Property IRecentFileCollection_Pinned As IEnumerable Implements IRecentFileCollection.Pinned
    Get
      Return Me.PinnedCollection
    End Get
  End Property

  Private ReadOnly Property IRecentFileCollection_Unpinned As IEnumerable Implements IRecentFileCollection.Unpinned
    Get
      Return Me.UnpinnedCollection
    End Get
  End Property

  Public Function FindRecentFile(location As ILocation, writeInWindowsRecentFiles As Boolean) As T
    ' A new T needs a public parameterless constructor. While testing it is returned without being
    ' added. Setting Date on a found or new item raises the date event, which moves the item to
    ' the front of the unpinned segment.
    Dim ret = Me.Where(Function(r) r.Location.IsSameLocation(location)).FirstOrDefault
    If ret Is Nothing Then
      ret = Activator.CreateInstance(GetType(T))
      ret.Location = location
      If Not CurrentDomain.IsTesting Then MyBase.Add(ret)
      If writeInWindowsRecentFiles Then Recientes.SHAddToRecentDocs(Recientes.ShellAddToRecentDocsFlags.Path, location.Localizator)
    End If
    ret.Date = Date.Now
    Return ret
  End Function
End Class
