' Lets elements inside a DevExpress ribbon opt out of the ribbon's right-click popup menu. A
' shared dictionary maps each RibbonControl to its elements marked with IgnoreRibbonRightClick.
' The RibbonPopupMenuShowing handler is attached to a ribbon when its first element is marked and
' detached when its last is unmarked. On each menu request the handler hit-tests under the mouse
' and cancels the menu if the hit or any of its visual ancestors is marked.
Imports System.Windows
Imports DevExpress.Xpf.Ribbon
Imports ValmeZo

Namespace Behaviors
Public NotInheritable Class RibbonAttachedProperties

#Region "IgnoreRibbonRightClick"
    Public Shared ReadOnly IgnoreRibbonRightClickProperty As DependencyProperty =
        DependencyProperty.RegisterAttached("IgnoreRibbonRightClick", GetType(Boolean), GetType(RibbonAttachedProperties), New FrameworkPropertyMetadata(False,
                                            AddressOf OnIgnoreRibbonRightClickAttachedPropertyChanged))

    Public Shared Sub SetIgnoreRibbonRightClick(dp As DependencyObject, value As Boolean)
        dp.SetValue(IgnoreRibbonRightClickProperty, value)
    End Sub

    <AttachedPropertyBrowsableForChildrenAttribute>
    Public Shared Function GetIgnoreRibbonRightClick(dp As DependencyObject) As Boolean
        Return dp.GetValue(IgnoreRibbonRightClickProperty)
    End Function

    ''' <summary>
    ''' Marking registers d under its ribbon, creating the list and subscribing once per ribbon;
    ''' when no ribbon is returned for d, nothing is recorded.
    ''' </summary>
    Private Shared Sub OnIgnoreRibbonRightClickAttachedPropertyChanged(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
        If d IsNot Nothing Then

            Dim rbc = d.FindRibbon
            If rbc IsNot Nothing Then

                If e.NewValue AndAlso Not RightClickIgnoreOnElements.ContainsKey(rbc) Then
                    RightClickIgnoreOnElements.Add(rbc, New List(Of DependencyObject))
                    AddHandler rbc.RibbonPopupMenuShowing, AddressOf OnRibbonPopupMenuShowing
                End If

                Dim lst = RightClickIgnoreOnElements.GetIfExists(rbc, Nothing)

                ' The list exists here because the entry was created above whenever the new value
                ' is True.
                If e.NewValue Then
                    lst.Add(d)
                Else 'OLDVALUE
                    If lst IsNot Nothing Then
                        If lst.Contains(d) Then
                            lst.Remove(d)
                            ' Removing the last element unsubscribes and drops the entry, so the
                            ' dictionary holds only ribbons that still have marked elements.
                            If lst.Count = 0 Then
                                RemoveHandler rbc.RibbonPopupMenuShowing, AddressOf OnRibbonPopupMenuShowing
                                RightClickIgnoreOnElements.Remove(rbc)
                            End If
                        End If
                    End If
                End If
            End If
        End If
    End Sub
#End Region

    ''' <summary>
    ''' Shared across all ribbons; entries last until their ribbon's last marked element is
    ''' unmarked.
    ''' </summary>
    Private Shared ReadOnly Property RightClickIgnoreOnElements As New Dictionary(Of RibbonControl, List(Of DependencyObject))

    Private Shared Sub OnRibbonPopupMenuShowing(sender As Object, e As RibbonPopupMenuShowingEventArgs)

        Dim lst = RightClickIgnoreOnElements.GetIfExists(CType(sender, DevExpress.Xpf.Ribbon.RibbonControl), Nothing)
        ' A hit-test miss gives Nothing, which fails the TypeOf check, so the menu shows. The hit
        ' and its ancestors are both checked, so right-clicking text inside a marked element also
        ' cancels.
        Dim chk = Media.VisualTreeHelper.HitTest(sender, Input.Mouse.GetPosition(sender))?.VisualHit
        ''''''''''''''''' Codigo para cancelar El ShowMenu si es popup's
        If lst IsNot Nothing AndAlso TypeOf chk Is DependencyObject AndAlso (New DependencyObject() {chk}).Concat(chk.VisualTreeAncestors(Of DependencyObject)()).ToList().Any(Function(anc) lst.Contains(anc)) Then e.Cancel = True
    End Sub

End Class
End Namespace
