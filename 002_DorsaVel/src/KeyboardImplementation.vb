' Reports whether Control, Alt, Shift or Escape is currently held, using WPF's Keyboard class.
' When a WPF Application exists, each read runs on that application's dispatcher thread through a
' synchronous Invoke. Without an Application, the read runs on the calling thread. Shift and Esc
' are private, so they can be read only through IKeyboard.
Imports ValmeZo
Imports System.Windows.Input
Imports System.Windows

Public Class KeyboardImplementation
    Implements IKeyboard

    Public ReadOnly Property Control As Boolean Implements IKeyboard.Control
        Get
            Return IsModifierPressed(ModifierKeys.Control)
        End Get
    End Property

    Public ReadOnly Property Alt As Boolean Implements IKeyboard.Alt
        Get
            Return IsModifierPressed(ModifierKeys.Alt)
        End Get
    End Property

    Private ReadOnly Property Shift As Boolean Implements IKeyboard.Shift
        Get
            Return IsModifierPressed(ModifierKeys.Shift)
        End Get
    End Property

    Private Function IsModifierPressed(modifier As ModifierKeys) As Boolean
        ' The lambda writes to this local, and Invoke blocks until the lambda has run, so result
        ' is set before it is returned.
        Dim result As Boolean
        If Application.Current Is Nothing Then
            ' HasFlag is True whenever this modifier is held, even if other modifiers are held
            ' with it.
            result = Keyboard.Modifiers.HasFlag(modifier)
        Else
            Application.Current.Dispatcher.Invoke(Sub() result = Keyboard.Modifiers.HasFlag(modifier))
        End If
        Return result
    End Function

    Private ReadOnly Property Esc As Boolean Implements IKeyboard.Esc
        Get
            Dim result As Boolean
            If Application.Current Is Nothing Then
                result = Keyboard.IsKeyDown(Key.Escape)
            Else
                Application.Current.Dispatcher.Invoke(Sub() result = Keyboard.IsKeyDown(Key.Escape))
            End If
            Return result
        End Get
    End Property

End Class
