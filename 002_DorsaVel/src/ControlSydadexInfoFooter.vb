Imports ValmeZo.Language

''' <summary>
''' The footer of a form group: a line of information and the standard buttons chosen by Buttons
''' (flags of <see cref="ControlSydadexInfoFooter.Buttons"/>: 1 Accept, 2 Cancel; 0 none). The
''' buttons accept or cancel the window the form is in.
''' </summary>
Public Class ControlSydadexInfoFooter
    Inherits DockPanel

    ''' <summary>
    ''' Flags of Buttons, combined with Or: 1 shows Accept, 2 shows Cancel, and 3 shows both.
    ''' </summary>
    Public Const AcceptButton As Integer = 1
    Public Const CancelButton As Integer = 2

    ''' <summary>
    ''' A change to either Buttons or Info calls Construir, which rebuilds all the children. The
    ''' footer therefore always matches the current pair of values, and the defaults (0 and Nothing)
    ''' leave it collapsed.
    ''' </summary>
    Public Shared ReadOnly ButtonsProperty As DependencyProperty = DependencyProperty.Register("Buttons", GetType(Integer), GetType(ControlSydadexInfoFooter), New FrameworkPropertyMetadata(0, Sub(d, e) DirectCast(d, ControlSydadexInfoFooter).Construir()))
    Public Shared ReadOnly InfoProperty As DependencyProperty = DependencyProperty.Register("Info", GetType(String), GetType(ControlSydadexInfoFooter), New FrameworkPropertyMetadata(Nothing, Sub(d, e) DirectCast(d, ControlSydadexInfoFooter).Construir()))

    Public Property Buttons As Integer
        Get
            Return GetValue(ButtonsProperty)
        End Get
        Set(value As Integer)
            SetValue(ButtonsProperty, value)
        End Set
    End Property

    Public Property Info As String
        Get
            Return GetValue(InfoProperty)
        End Get
        Set(value As String)
            SetValue(InfoProperty, value)
        End Set
    End Property

    Private Sub Construir()
        Children.Clear()
        LastChildFill = True
        ' Collapsed only when there is neither a button nor any text, so an empty footer takes no
        ' space.
        Visibility = If(Buttons = 0 AndAlso String.IsNullOrEmpty(Info), Visibility.Collapsed, Visibility.Visible)
        ' Children dock right in the order they are added. Cancel goes in first and takes the far
        ' right, with Accept to its left. The text block comes last and fills the space that
        ' remains, because LastChildFill is set.
        If (Buttons And CancelButton) <> 0 Then Children.Add(Boton(Literals.Cancel, False))
        If (Buttons And AcceptButton) <> 0 Then Children.Add(Boton(Literals.Accept, True))
        Children.Add(New TextBlock With {.Text = Info, .TextWrapping = TextWrapping.Wrap, .VerticalAlignment = VerticalAlignment.Center, .Margin = New Thickness(3)})
    End Sub

    Private Function Boton(texto As String, aceptar As Boolean) As Button
        ' IsDefault and IsCancel let Enter press Accept and Escape press Cancel.
        Dim b As New Button With {.Content = texto, .MinWidth = 75, .Margin = New Thickness(3), .IsDefault = aceptar, .IsCancel = Not aceptar}
        DockPanel.SetDock(b, Dock.Right)
        AddHandler b.Click, Sub()
                                ' The window is looked up when the button is clicked, not when the
                                ' footer is built. Outside any window, the click does nothing.
                                Dim ventana = Window.GetWindow(Me)
                                If ventana Is Nothing Then Return
                                ' Accept in a VentanaBase goes through OnAccept. Cancel, or Accept
                                ' in any other window, just closes the window.
                                If aceptar AndAlso TypeOf ventana Is Paneles.VentanaBase Then
                                    DirectCast(ventana, Paneles.VentanaBase).OnAccept()
                                Else
                                    ventana.Close()
                                End If
                            End Sub
        Return b
    End Function
End Class
