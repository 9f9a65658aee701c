' Shows a FontProperties value as a text box whose own style previews the font, and edits it
' through a DevExpress font dialog. The dialog needs a RichEditControl, so a hidden one is created
' on first use inside the nearest Grid ancestor. The font is loaded into that control's document
' defaults, the dialog runs, and the characters of the whole document are read back into the same
' FontProperties object. UpdateCurrentStyle then rebuilds style and text; it also runs whenever
' Value changes.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Data
Imports System.Windows.Input
Imports DevExpress.Utils
Imports DevExpress.Xpf.Editors.Settings
Imports DevExpress.Xpf.RichEdit
Imports DevExpress.XtraRichEdit
Imports DevExpress.XtraRichEdit.API.Native
Imports ValmeZo.Language.Literals
Imports ValmeZo
Imports DorsaVel.Controls
Imports DorsaVel.Converters
Imports DevExpress.XtraRichEdit.Commands
Imports Sydadex.Sql

Namespace Controls
    Public Class ControlFontProperties
        Inherits TextBoxConBoton

        Public ReadOnly Property FontProperties As FontProperties
            Get
                Return DirectCast(Value, FontProperties)
            End Get
        End Property
        Protected Overrides Sub OnValueChanged(e As System.Windows.DependencyPropertyChangedEventArgs)
            MyBase.OnValueChanged(e)
            UpdateCurrentStyle()
        End Sub

        Private _RichEditControl As RichEditControl
        ''' <summary>
        ''' Needs a Grid ancestor in the visual tree when the dialog first opens; without one,
        ''' parentGrid is Nothing and Children.Add throws.
        ''' </summary>
        Private ReadOnly Property RichEditControl As RichEditControl
            Get
                If _RichEditControl Is Nothing Then
                    Dim parentGrid As Grid = Me.VisualTreeAncestor(Of Grid)()
                    Dim rec As New RichEditControl With {.Visibility = Visibility.Hidden}
                    parentGrid.Children.Add(rec)
                    _RichEditControl = rec
                End If
                Return _RichEditControl
            End Get
        End Property


        Sub New()

            ButtonCommand = New Comando(Sub() OpenFontDialog())
            ' Clearing assigns an empty FontProperties rather than Nothing.
            ClearValueCommand = New Comando(Sub() Value = New FontProperties)
            ' The clear button follows this box's own Text through NullToBooleanConverter, and
            ' Text is emptied whenever the font is empty.
            SetBinding(ShowClearValueButtonProperty, New Binding With {.Path = New PropertyPath("Text"), .Source = Me, .Converter = ConverterHandlerExtension.GetValueConverter(Of NullToBooleanConverter)()})

            Style = Nothing
        End Sub
        Private Sub OpenFontDialog()
            Mouse.OverrideCursor = Nothing
            If FontProperties Is Nothing Then Value = New FontProperties
            RichEditControl.Document.DefaultCharacterProperties.LoadFrom(FontProperties)
            RichEditControl.ForceEvaluateBindings()
            Dim fontCommand = New ShowFontFormCommand(RichEditControl)
            fontCommand.Execute()
            ' The font is read back without checking how the dialog closed. The same object is
            ' changed in place, so Value is not reassigned and UpdateCurrentStyle must be called
            ' directly.
            Dim characters As CharacterProperties = RichEditControl.Document.BeginUpdateCharacters(RichEditControl.Document.Range)
            FontProperties.LoadFrom(characters)
            UpdateCurrentStyle()
            RichEditControl.Document.EndUpdateCharacters(characters)
        End Sub
        Private Sub UpdateCurrentStyle()
            If FontProperties Is Nothing OrElse FontProperties.IsEmpty Then
                Style = Nothing
                Text = Nothing
            Else
                ' Only the six listed properties become setters. The new Style targets
                ' TextBoxConBoton and replaces any previous style; when no setters result, no
                ' style is applied.
                Dim spl As List(Of Setter) = DirectCast(FontProperties, IFontProperties).CreateSetterList(Control.FontFamilyProperty, Control.FontSizeProperty, Control.FontStyleProperty, Control.FontWeightProperty, Control.ForegroundProperty, TextBox.TextDecorationsProperty)
                If spl.Count > 0 Then
                    Dim st As New Style(GetType(TextBoxConBoton))
                    st.Setters.AddRange(spl)
                    Style = st
                Else
                    Style = Nothing
                End If
            End If
            Text = TextoDelValue()
        End Sub

        Protected Overrides Function TextoDelValue() As String
            If FontProperties Is Nothing OrElse FontProperties.IsEmpty Then
                Return String.Empty
            Else
                ' An existing non-empty Text is kept, so TestText appears only when the box had no
                ' text. A font set on an empty box shows TestText, and later font changes keep
                ' that text.
                If Not DirectCast(Text, IEnumerable).IsNullOrEmpty Then
                    Return Text
                Else
                    Return TestText
                End If
            End If
        End Function

    End Class
End Namespace
