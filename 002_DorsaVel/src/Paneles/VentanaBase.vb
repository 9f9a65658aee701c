Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports ValmeZo
Imports ValmeZo.Language

Namespace Paneles
''' <summary>
''' The window that hosts a PanelBase: its title, size, extra actions, help, accept and cancel
''' buttons and status bar all come from the panel. Accepting saves the panel's changes (see
''' OnAccept); the dialog result tells the caller whether they were saved.
''' </summary>
Public Class VentanaBase
    Inherits Window

    Public ReadOnly Property Panel As PanelBase

    Private ReadOnly AcceptButton As Button

    Private ReadOnly CancelButton As Button

    Private IsSaving As Boolean

    Private Sub New(panel As PanelBase)
        Me.Panel = panel
        Title = panel.Titulo
        Icon = SydadexApplication.Current?.Icono()
        ShowInTaskbar = False
        WindowStartupLocation = WindowStartupLocation.CenterOwner
        Owner = SydadexApplication.Current?.GetActiveWindow()
        If Owner Is Nothing Then WindowStartupLocation = WindowStartupLocation.CenterScreen

        ' Size: the panel's start size when it has one (its width only, the height then follows the
        ' content), otherwise the size of its content.
        If panel.StartSize.Width > 0 AndAlso panel.StartSize.Height > 0 Then
            Width = panel.StartSize.Width
            Height = panel.StartSize.Height
        ElseIf panel.StartSize.Width > 0 Then
            Width = panel.StartSize.Width
            SizeToContent = SizeToContent.Height
        ElseIf panel.IsWidthSizable AndAlso panel.IsHeightSizable Then
            SizeToContent = SizeToContent.WidthAndHeight
        ElseIf panel.IsWidthSizable Then
            SizeToContent = SizeToContent.Height
        Else
            SizeToContent = SizeToContent.Width
        End If
        If Not panel.IsWidthSizable AndAlso Not panel.IsHeightSizable Then ResizeMode = ResizeMode.NoResize

        Dim buttons As New DockPanel With {.Margin = New Thickness(8), .LastChildFill = False}

        For Each extraCommand In panel.ExtraActions.EmptyIfNull.Where(Function(c) c IsNot Nothing)
            Dim extra As New Button With {.Content = extraCommand.Name, .Command = extraCommand, .Margin = New Thickness(0, 0, 6, 0), .Padding = New Thickness(10, 3, 10, 3)}
            DockPanel.SetDock(extra, Dock.Left)
            buttons.Children.Add(extra)
        Next

        If panel.HelpName IsNot Nothing Then
            Dim helpButton As New Button With {.Content = Literals.Help, .Margin = New Thickness(0, 0, 6, 0), .Padding = New Thickness(10, 3, 10, 3)}
            AddHandler helpButton.Click, Sub() OpenHelp()
            DockPanel.SetDock(helpButton, Dock.Left)
            buttons.Children.Add(helpButton)
        End If

        CancelButton = New Button With {.Content = Literals.Cancel, .IsCancel = True, .MinWidth = 80, .Padding = New Thickness(10, 3, 10, 3),
                                        .Visibility = If(panel.MostrarBtnCancelar, Visibility.Visible, Visibility.Collapsed)}
        AddHandler CancelButton.Click, Sub() Cancel()
        DockPanel.SetDock(CancelButton, Dock.Right)
        buttons.Children.Add(CancelButton)

        Dim acceptContent As New StackPanel With {.Orientation = Orientation.Horizontal}
        If panel.AcceptIconVisible AndAlso panel.AcceptButtonIcon IsNot Nothing Then
            acceptContent.Children.Add(New Image With {.Source = panel.AcceptButtonIcon, .Width = 16, .Height = 16, .Margin = New Thickness(0, 0, 6, 0)})
        End If
        acceptContent.Children.Add(New TextBlock With {.Text = If(panel.BtnAceptarSoloCierra, Literals.Close, panel.AcceptButtonText), .VerticalAlignment = VerticalAlignment.Center})
        AcceptButton = New Button With {.Content = acceptContent, .IsDefault = True, .MinWidth = 80, .Margin = New Thickness(0, 0, 6, 0), .Padding = New Thickness(10, 3, 10, 3),
                                        .Visibility = If(panel.MostrarBtnAceptar, Visibility.Visible, Visibility.Collapsed)}
        AddHandler AcceptButton.Click, Sub() OnAccept()
        DockPanel.SetDock(AcceptButton, Dock.Right)
        buttons.Children.Add(AcceptButton)

        Dim root As New DockPanel
        If panel.StatusBar IsNot Nothing Then
            DockPanel.SetDock(panel.StatusBar, Dock.Bottom)
            root.Children.Add(panel.StatusBar)
        End If
        If panel.RibbonPanel IsNot Nothing Then DockPanel.SetDock(panel.RibbonPanel, Dock.Top) : root.Children.Add(panel.RibbonPanel)
        DockPanel.SetDock(buttons, Dock.Bottom)
        root.Children.Add(buttons)
        root.Children.Add(panel)
        Content = root

        AddHandler Closed, Sub() panel.OnClose()
    End Sub

#Region "Shared"

    ''' <summary>
    ''' A window hosting panel, not shown yet.
    ''' </summary>
    Public Shared Function Create(panel As PanelBase) As VentanaBase
        Return New VentanaBase(panel)
    End Function

    ''' <summary>
    ''' Shows panel as a dialog; True when it was accepted and its changes saved.
    ''' </summary>
    Public Shared Function MostrarVentana(panel As PanelBase) As Boolean
        Return Create(panel).ShowDialog().GetValueOrDefault()
    End Function

    ''' <summary>
    ''' Shows panel in a window of its own and returns at once.
    ''' </summary>
    Public Shared Sub MostrarVentanaNoModal(panel As PanelBase)
        Create(panel).ShowEnsuringNotBehind()
    End Sub

#End Region

    ''' <summary>
    ''' Accept: nothing while the panel has binding errors (the first is shown); a panel whose
    ''' accept only closes is closed; otherwise the panel saves (asynchronously when AcceptAsync)
    ''' and the window closes accepted when saving succeeded. Errors are shown and keep it open.
    ''' </summary>
    Public Async Sub OnAccept()
        If IsSaving Then Return
        If Panel.BindingExceptions.Count > 0 Then
            UserInteraction.Box(Panel.BindingExceptions.First)
            Return
        End If
        If Panel.BtnAceptarSoloCierra Then
            CloseWith(True)
            Return
        End If
        Dim saved As Boolean
        IsSaving = True
        AcceptButton.IsEnabled = False
        Try
            If Panel.AcceptAsync Then
                saved = Await Panel.GuardarCambiosAsync()
            Else
                saved = Panel.GuardarCambios()
            End If
        Catch ex As OperationCanceledException
            saved = False
        Catch ex As Exception
            UserInteraction.Box(ex)
            saved = False
        Finally
            IsSaving = False
            AcceptButton.IsEnabled = True
        End Try
        If saved Then CloseWith(True)
    End Sub

    Private Sub Cancel()
        CloseWith(False)
    End Sub

    ''' <summary>
    ''' A dialog closes with its result; a window shown without ShowDialog just closes.
    ''' </summary>
    Private Sub CloseWith(result As Boolean)
        Try
            DialogResult = result
        Catch ex As InvalidOperationException
            Close()
        End Try
    End Sub

    Private Sub OpenHelp()
        Dim uri = If(Help.GetHelpUri(Panel.HelpName), HelpOptions.ManualUri)
        uri?.Start()
    End Sub

End Class
End Namespace
