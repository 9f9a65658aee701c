Namespace Paneles
''' <summary>
''' What <see cref="PanelSeleccionObjeto"/> shows: the items, how each is drawn (ItemTemplate, or an
''' image and the text of DisplayTextPath; ImageSelectors give another image to the items whose
''' Boolean property is true), the items selected at start and the window's title and size.
''' </summary>
Public Class PanelSeleccionObjetoOptions(Of T)
    Public Sub New(items As IEnumerable(Of T))
        Me.Items = If(items, Enumerable.Empty(Of T)).ToList
    End Sub

    Public ReadOnly Property Items As IList(Of T)
    Public Property Title As String
    Public Property ItemTemplate As DataTemplate
    Public Property DisplayTextPath As String
    Public Property ImagePath As String
    Public Property ImageSelectors As IEnumerable(Of KeyValuePair(Of String, String))
    ''' <summary>A first item "All" that selects or clears every item (multiple selection).</summary>
    Public Property ShowAllItem As Boolean
    Public Property StartSize As System.Windows.Size = New System.Windows.Size(400, 450)
    Public Property SelectedItems As IEnumerable(Of T)
    Public Property SelectedItem As T
End Class
End Namespace
