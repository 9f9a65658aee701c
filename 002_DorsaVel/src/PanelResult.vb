''' <summary>
''' Pairs a value with an accepted flag; Cancelled uses the private constructor, leaving IsAccepted
''' False and Value at the default of T.
''' </summary>
Public Class PanelResult(Of T)
    Public Property Value As T
    Public Property IsAccepted As Boolean
    Public Sub New(ByVal value As T, ByVal accepted As Boolean)
        Me.Value = value
        Me.IsAccepted = accepted
    End Sub
    Private Sub New()
    End Sub
    Public Shared Function Cancelled() As PanelResult(Of T)
        Return New PanelResult(Of T) With {.IsAccepted = False}
    End Function
End Class
