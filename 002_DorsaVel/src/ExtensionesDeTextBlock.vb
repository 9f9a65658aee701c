' Recovers the plain text a TextBlock shows, walking its inline tree when there is one, and
' measures how large a given string would render in that block's font.
Imports System.Runtime.CompilerServices
Imports System.Windows.Controls
Imports System.Windows.Documents
Imports System.Windows.Media

Public Module ExtensionesDeTextBlock

#Region "Funciones públicas"
    ''' <summary>
    ''' Uses the Text property only when the block has no inlines.
    ''' </summary>
    <Extension>
    Public Function GetText(ByVal textBlock As TextBlock) As String
        If textBlock.Inlines.Count = 0 Then
            Return textBlock.Text
        Else
            Return textBlock.Inlines.GetText
        End If
    End Function
    <Extension>
    Public Function GetText(ByVal inlines As InlineCollection) As String
        Dim sb As New System.Text.StringBuilder
        For Each Inline As Inline In inlines
            sb.Append(Inline.GetText)
        Next
        Return sb.ToString()
    End Function
    ''' <summary>
    ''' Spans, including Bold and Italic, recurse into their children, so Run "A", LineBreak,
    ''' Bold(Run "B") gives "A" &amp; vbCrLf &amp; "B". Any other inline, such as an anchored block,
    ''' contributes an empty string.
    ''' </summary>
    <Extension>
    Public Function GetText(ByVal inline As Inline) As String
        If TypeOf inline Is Run Then
            Return CType(inline, Run).Text
        ElseIf TypeOf inline Is Span Then
            Return CType(inline, Span).Inlines.GetText
        ElseIf TypeOf inline Is LineBreak Then
            Return vbCrLf
        ElseIf TypeOf inline Is AnchoredBlock Then
        End If
        Return String.Empty
    End Function
    ''' <summary>
    ''' Uses the block's font family, style, weight, stretch and size, plus its DPI and the current
    ''' culture, so the measurement matches how the block renders. No maximum width is set, so the
    ''' text only breaks at its own line breaks.
    ''' </summary>
    <Extension>
    Public Function GetTextSize(ByVal textBlock As TextBlock,
                                ByVal text As String
                               ) As System.Windows.Size
        Dim typeface As New Typeface(textBlock.FontFamily,
                                     textBlock.FontStyle,
                                     textBlock.FontWeight,
                                     textBlock.FontStretch
                                    )
        Dim formattedText As New FormattedText(text,
                                               System.Globalization.CultureInfo.CurrentCulture,
                                               textBlock.FlowDirection,
                                               typeface,
                                               textBlock.FontSize,
                                               textBlock.Foreground,
                                               VisualTreeHelper.GetDpi(textBlock).PixelsPerDip
                                              )
        Return New System.Windows.Size(formattedText.Width, formattedText.Height)
    End Function
#End Region

End Module
