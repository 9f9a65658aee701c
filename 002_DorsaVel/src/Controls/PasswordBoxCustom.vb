' A text box that keeps the real text in Password and shows only asterisks. Typing, space, Delete,
' Backspace and paste are intercepted and applied to Password at the caret. Every Password change
' rewrites Text as one asterisk per character. Copy and cut are swallowed, and Password binds two
' way by default.
Imports System.Windows
Imports System.Windows.Input
Imports System.Windows.Controls
Imports System.Runtime.InteropServices

Namespace Controls
    Public Class PasswordBoxCustom
        Inherits TextBox

        Public Shared ReadOnly PasswordProperty As DependencyProperty

        Public Property Password As String
            Get
                Return GetValue(PasswordProperty)
            End Get
            Set(value As String)
                SetValue(PasswordProperty, value)
            End Set
        End Property

        Public Sub New()
            AddHandler PreviewTextInput, AddressOf OnPreviewTextInput
            AddHandler PreviewKeyDown, AddressOf OnPreviewKeyDown
            CommandManager.AddPreviewExecutedHandler(Me, AddressOf PreviewExecutedHandler)
            DataObject.AddPastingHandler(Me, AddressOf PastingHandler)
        End Sub

        Shared Sub New()
            PasswordProperty = DependencyProperty.Register("Password", GetType(String), GetType(PasswordBoxCustom), New FrameworkPropertyMetadata(String.Empty, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault, AddressOf PasswordCambiado))
        End Sub

        ''' <summary>
        ''' Setting a Nothing password to empty re-enters this callback, which then masks zero
        ''' characters; for example, "abc" is shown as "***".
        ''' </summary>
        Private Shared Sub PasswordCambiado(ByVal obj As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)
            Dim psb = TryCast(obj, PasswordBoxCustom)
            If psb.Password Is Nothing Then
                psb.Password = String.Empty
            End If
            psb.Text = New String("*"c, psb.Password.Length)
        End Sub

        Private Shared Sub PreviewExecutedHandler(sender As Object, executedRoutedEventArgs As ExecutedRoutedEventArgs)
            'copy / cut are blocked because they can be used to reveal the actual content
            If executedRoutedEventArgs.Command.Equals(ApplicationCommands.Copy) OrElse executedRoutedEventArgs.Command.Equals(ApplicationCommands.Cut) Then
                executedRoutedEventArgs.Handled = True
                Return
            End If

            'custom paste should handle clipboard data
            If executedRoutedEventArgs.Command.Equals(ApplicationCommands.Paste) Then
                ' Only text-format clipboard data is read and inserted at the caret. The command
                ' is marked handled so the TextBox does not paste into the masked Text itself.
                TryCast(sender, PasswordBoxCustom).AddToSecureString(CStr(Clipboard.GetData(DataFormats.Text)))
                executedRoutedEventArgs.Handled = True
            End If
        End Sub

        Private Shared Sub PastingHandler(sender As Object, e As DataObjectPastingEventArgs)
            ' Pasting that reaches the DataObject pasting event goes into Password the same way
            ' and is handled, so it never lands in Text directly.
            TryCast(sender, PasswordBoxCustom).AddToSecureString(CStr(e.SourceDataObject.GetData(DataFormats.Text)))
            e.Handled = True
        End Sub

        Private Sub OnPreviewTextInput(sender As Object, textCompositionEventArgs As TextCompositionEventArgs)
            AddToSecureString(textCompositionEventArgs.Text)
            ' Handling the input stops the TextBox from inserting the typed characters into the
            ' asterisk Text itself.
            textCompositionEventArgs.Handled = True
        End Sub

        Private Sub OnPreviewKeyDown(sender As Object, keyEventArgs As KeyEventArgs)
            ' With Alt held, WPF reports Key.System and puts the real key in SystemKey.
            Dim pressedKey As Key = (If(keyEventArgs.Key = Key.System, keyEventArgs.SystemKey, keyEventArgs.Key))
            Select Case pressedKey
                Case Key.Space
                    AddToSecureString(" ")
                    keyEventArgs.Handled = True
                Case Key.Delete, Key.Back
                    ' A selection is deleted as a whole. Otherwise Delete removes the character
                    ' after the caret and Backspace removes the one before it.
                    If SelectionLength > 0 Then
                        RemoveFromSecureString(SelectionStart, SelectionLength)
                    ElseIf pressedKey = Key.Delete AndAlso CaretIndex < Text.Length Then
                        RemoveFromSecureString(CaretIndex, 1)
                    ElseIf pressedKey = Key.Back AndAlso CaretIndex > 0 Then
                        ' Backspace with the caret inside the text moves the caret back one: with
                        ' the caret at 3 in five characters, index 2 is removed and the caret ends
                        ' at 2.
                        Dim caretIdx As Integer = CaretIndex
                        If CaretIndex > 0 AndAlso CaretIndex < Text.Length Then
                            caretIdx -= 1
                        End If
                        RemoveFromSecureString(CaretIndex - 1, 1)
                        CaretIndex = caretIdx
                    End If
                    keyEventArgs.Handled = True
                Case Else
                    Exit Select
            End Select
        End Sub

        ''' <summary>
        ''' Typing over a selection first removes it. Each character then goes in at the caret; for
        ''' example, "xy" typed at caret 2 in "abcd" gives "abxycd" with the caret at 4. The caret
        ''' is read and set per character because each Password change rewrites Text.
        ''' </summary>
        Private Sub AddToSecureString(text__1 As String)
            If SelectionLength > 0 Then
                RemoveFromSecureString(SelectionStart, SelectionLength)
            End If

            For Each ch As Char In text__1
                Dim idx As Integer = CaretIndex
                Password = Password.Insert(idx, ch)
                CaretIndex = idx + 1
            Next
        End Sub

        ''' <summary>
        ''' Removes trimLength characters starting at startIndex one at a time, then restores the
        ''' caret position saved before the first change.
        ''' </summary>
        Private Sub RemoveFromSecureString(startIndex As Integer, trimLength As Integer)

            Dim idx As Integer = CaretIndex
            For i As Integer = 0 To trimLength - 1
                Password = Password.Remove(startIndex, 1)
            Next
            CaretIndex = idx
        End Sub
    End Class
End Namespace
