' Implements an attached Boolean behavior that copies an element's text to the clipboard when
' Ctrl+C is released over it. Setting the property to True hooks PreviewKeyUp and setting it to
' False unhooks it. On the key, a TreeViewItem for which EstaCompartiendoSeleccion is True copies
' the text of every selected item in its ancestor TreeView, one per line. Any other element copies
' only its own text. TextToCopy resolves that text by following headers recursively.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports ValmeZo
Imports Crono.Sql

Namespace Behaviors
Public NotInheritable Class AllowCopyText

    Public Shared ReadOnly AllowCopyTextProperty As DependencyProperty = _
         DependencyProperty.RegisterAttached("AllowCopyText", GetType(Boolean), GetType(AllowCopyText), New FrameworkPropertyMetadata(False, New PropertyChangedCallback(AddressOf OnAllowCopyTextChanged)))

    Public Shared Function GetAllowCopyText(ByVal item As FrameworkElement) As Boolean
        Return CBool(item.GetValue(AllowCopyTextProperty))
    End Function

    Public Shared Sub SetAllowCopyText(ByVal item As FrameworkElement, value As Boolean)
        item.SetValue(AllowCopyTextProperty, value)
    End Sub

    Private Shared Sub OnAllowCopyTextChanged(ByVal obj As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)
        Dim control As FrameworkElement = TryCast(obj, FrameworkElement)
        If control IsNot Nothing Then
            If CBool(e.NewValue) Then
                ' The callback only runs when the value actually changes, so repeated True
                ' assignments do not stack handlers.
                AddHandler control.PreviewKeyUp, AddressOf OnPreviewKeyUp
            Else
                ' A shared method is used as the handler, so RemoveHandler matches the delegate
                ' added above.
                RemoveHandler control.PreviewKeyUp, AddressOf OnPreviewKeyUp
            End If
        End If
    End Sub

    Private Shared Sub OnPreviewKeyUp(ByVal sender As Object, e As KeyEventArgs)
        ' The check runs on key-up, so Ctrl must still be held when C is released.
        If Device.IsControlKeyDown AndAlso e.Key = Key.C Then
            Dim fe As FrameworkElement = DirectCast(sender, FrameworkElement)
            If TypeOf (fe) Is TreeViewItem Then
                Dim tvi = fe.Cast(Of TreeViewItem)
                If tvi.EstaCompartiendoSeleccion() Then
                    Dim items = tvi.VisualTreeAncestor(Of TreeView).SelectedItems(Of TreeViewItem)
                    Dim s As String = items.Select(Function(tvi2 As TreeViewItem) TextToCopy(tvi2)).JoinLines()
                    SystemClipboard.Copy(s)
                    ' Exiting here stops the single-element copy below from overwriting the
                    ' multi-line clipboard text.
                    Exit Sub
                End If
            End If
            SystemClipboard.Copy(TextToCopy(fe))
        End If
    End Sub

    ''' <summary>
    ''' A String header is returned as is, and a headered control recurses into its Header. For
    ''' example, a TreeViewItem with Header "Orders" yields "Orders". If Header is Nothing, or the
    ''' object is any other FrameworkElement, all its text blocks are used. Any other object gives
    ''' an empty string.
    ''' </summary>
    Private Shared Function TextToCopy(obj As Object) As String
        Dim str As String
        If TypeOf (obj) Is String Then
            str = CStr(obj)
        ElseIf TypeOf (obj) Is HeaderedItemsControl Then
            Dim hic = DirectCast(obj, HeaderedItemsControl)
            If hic.Header IsNot Nothing Then
                str = TextToCopy(hic.Header)
            Else
                str = hic.GetAllTextBlocksText
            End If
        ElseIf TypeOf (obj) Is HeaderedContentControl Then
            Dim hcc = CType(obj, HeaderedContentControl)
            If hcc.Header IsNot Nothing Then
                str = TextToCopy(hcc.Header)
            Else
                str = hcc.GetAllTextBlocksText
            End If
        ElseIf TypeOf (obj) Is FrameworkElement Then
            Dim fe = DirectCast(obj, FrameworkElement)
            str = fe.GetAllTextBlocksText
        Else
            str = String.Empty
        End If
        Return str
    End Function

End Class
End Namespace
