' Holds a layout node: child layouts, item width and height as text, an orientation and an
' optional data panel. Items never reads as Nothing, because an unset list reads as an empty
' array. The constructor starts width and height at "*".
Imports Crono.Sql

<SDL("LAYOUT")>
Public Class Layout
    Implements ILayout

    Private _Items As IEnumerable(Of ILayout)

    Public Property ItemHeight As String Implements ILayout.ItemHeight

    Public Property Items As IEnumerable(Of ILayout) Implements ILayout.Items
        Get
            Return If(_Items, New ILayout() {})
        End Get
        Set(value As IEnumerable(Of ILayout))
            _Items = value
        End Set
    End Property

    Public Property ItemWidth As String Implements ILayout.ItemWidth

    Public Property Orientation As LayoutOrientation Implements ILayout.Orientation

    Public Property DataPanel As IPanel Implements ILayout.DataPanel

    Sub New()
        Items = New List(Of ILayout)
        ItemHeight = "*"
        ItemWidth = "*"
    End Sub

End Class
