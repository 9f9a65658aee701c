' Converts font settings between the application's font-properties model, WPF style setters with
' text decorations, and DevExpress rich-edit character properties. CreateSetterList adds setters
' only for values that differ from defaults, treating a missing name or size as the system message
' font. Its overload with a decorations property adds strikeout and underline lines built by
' TextDecorations, which gets the underline pattern from ToDashStyle. The two LoadFrom overloads
' copy in opposite directions and map strikeout and underline enums by member name.
Imports System.Windows
Imports System.Windows.Documents.Typography
Imports System.Windows.Media
Imports ValmeZo
Imports Crono.Sql
Imports DevExpress.XtraRichEdit.API.Native

Public Module ExtensionesDeFontProperties
    <Runtime.CompilerServices.Extension()>
    Public Function CreateSetterList(fontProperties As IFontProperties, fontFamilyProperty As DependencyProperty, fontSizeProperty As DependencyProperty, fontStyleProperty As DependencyProperty, fontWeightProperty As DependencyProperty, foregroundProperty As DependencyProperty) As List(Of Setter)
        Dim ret As New List(Of Setter)
        ' A null name falls back to the message font, so a family setter is added only when a
        ' different family is named. For example, Arial adds a setter, while Nothing or the
        ' message font's own name adds none.
        If Common.ExtensionesDeEnumerable.FirstNotNull(New String() {fontProperties.FontName, System.Windows.SystemFonts.MessageFontFamily.Source}) <> System.Windows.SystemFonts.MessageFontFamily.Source Then ret.Add(New Setter(fontFamilyProperty, New FontFamily(fontProperties.FontName)))
        ' Same rule for size. FontSize.Value is read only when FontSize is set, because a null
        ' size equals the fallback and skips this setter.
        If Common.ExtensionesDeEnumerable.FirstNotNull(New Double?() {fontProperties.FontSize, System.Windows.SystemFonts.MessageFontSize}) <> System.Windows.SystemFonts.MessageFontSize Then ret.Add(New Setter(fontSizeProperty, fontProperties.FontSize.Value))
        If fontProperties.IsItalic Then ret.Add(New Setter(fontStyleProperty, FontStyles.Italic))
        If fontProperties.IsBold Then ret.Add(New Setter(fontWeightProperty, FontWeights.Bold))
        If fontProperties.ForegroundColor IsNot Nothing Then ret.Add(New Setter(foregroundProperty, New SolidColorBrush(fontProperties.ForegroundColor.ToMediaColor)))
        ' These three setters target the typography attached properties rather than properties
        ' passed in. AllCapitals maps to small caps, and when both Subscript and Superscript are
        ' set, both variant setters are added with Superscript last.
        If fontProperties.AllCapitals Then ret.Add(New Setter(CapitalsProperty, FontCapitals.AllSmallCaps))
        If fontProperties.Subscript Then ret.Add(New Setter(VariantsProperty, FontVariants.Subscript))
        If fontProperties.Superscript Then ret.Add(New Setter(VariantsProperty, FontVariants.Superscript))
        Return ret
    End Function

    <Runtime.CompilerServices.Extension()>
    Public Function CreateSetterList(fontProperties As IFontProperties, fontFamilyProperty As DependencyProperty, fontSizeProperty As DependencyProperty, fontStyleProperty As DependencyProperty, fontWeightProperty As DependencyProperty, foregroundProperty As DependencyProperty, textDecorationsProperty As DependencyProperty) As List(Of Setter)
        Dim ret = fontProperties.CreateSetterList(fontFamilyProperty, fontSizeProperty, fontStyleProperty, fontWeightProperty, foregroundProperty)
        Dim decorations = fontProperties.TextDecorations
        ' A Nothing result from TextDecorations means neither strikeout nor underline is set, so
        ' no decorations setter is added.
        If Not decorations.IsNullOrEmpty Then ret.Add(New Setter(textDecorationsProperty, New TextDecorationCollection(decorations)))
        Return ret
    End Function

    <Runtime.CompilerServices.Extension()>
    Public Sub LoadFrom(cp As CharacterPropertiesBase, fontProperties As FontProperties)
        cp.AllCaps = fontProperties.AllCapitals
        ' Null name and size fall back to the system message font, so the rich-edit side always
        ' receives concrete values.
        cp.FontName = Common.ExtensionesDeEnumerable.FirstNotNull(New String() {fontProperties.FontName, System.Windows.SystemFonts.MessageFontFamily.Source})
        cp.FontSize = Common.ExtensionesDeEnumerable.FirstNotNull(New Double?() {fontProperties.FontSize, System.Windows.SystemFonts.MessageFontSize})
        cp.Subscript = fontProperties.Subscript
        cp.Superscript = fontProperties.Superscript
        If fontProperties.ForegroundColor IsNot Nothing Then cp.ForeColor = fontProperties.ForegroundColor.ToDrawingColor
        ' Bold and italic are only switched on here, never off, so a False value leaves whatever
        ' cp already held.
        If fontProperties.IsBold Then cp.Bold = True
        If fontProperties.IsItalic Then cp.Italic = True
        ' Enums are matched by member name with None passed as the fallback for names the target
        ' enum lacks.
        cp.Strikeout = fontProperties.StrikeoutType.ToString.ToEnum(Of StrikeoutType)(StrikeoutType.None)
        cp.Underline = fontProperties.UnderlineType.ToString.ToEnum(Of UnderlineType)(UnderlineType.None)
        If fontProperties.UnderlineColor IsNot Nothing Then cp.UnderlineColor = fontProperties.UnderlineColor.ToDrawingColor
    End Sub

    <Runtime.CompilerServices.Extension()>
    Public Sub LoadFrom(fontProperties As FontProperties, cp As CharacterPropertiesBase)
        fontProperties.AllCapitals = cp.AllCaps
        fontProperties.FontSize = cp.FontSize
        fontProperties.Subscript = cp.Subscript
        fontProperties.Superscript = cp.Superscript
        ' An Empty colour is treated like no colour and leaves the existing ForegroundColor
        ' unchanged.
        If cp.ForeColor.HasValue AndAlso cp.ForeColor.Value <> System.Drawing.Color.Empty Then fontProperties.ForegroundColor = cp.ForeColor.Value.ToNamedColor
        ' An empty name is stored as Nothing, which CreateSetterList and the other LoadFrom read
        ' as the system message font.
        fontProperties.FontName = cp.FontName.NullIfEmpty
        ' An unset Bold or Italic on the rich-edit side becomes False rather than staying
        ' undetermined.
        fontProperties.IsBold = If(cp.Bold.HasValue, cp.Bold, False)
        fontProperties.IsItalic = If(cp.Italic.HasValue, cp.Italic, False)
        If cp.Underline.HasValue Then fontProperties.UnderlineType = cp.Underline.Value.ToString.ToEnum(Of Common.UnderlineTypes)(Common.UnderlineTypes.None)
        If cp.Strikeout.HasValue Then fontProperties.StrikeoutType = cp.Strikeout.Value.ToString.ToEnum(Of Common.StrikeoutTypes)(Common.StrikeoutTypes.None)
        If cp.UnderlineColor.HasValue Then fontProperties.UnderlineColor = cp.UnderlineColor.Value.ToNamedColor
    End Sub

    <Runtime.CompilerServices.Extension()>
    Public Function TextDecorations(fontProperties As IFontProperties) As IEnumerable(Of TextDecoration)
        Dim list As New List(Of TextDecoration)
        ' A double strikeout is two lines offset half a unit either side of the strikethrough
        ' position, while any other strikeout kind gives one line.
        If fontProperties.StrikeoutType <> Common.StrikeoutTypes.None Then
            If fontProperties.StrikeoutType = Common.StrikeoutTypes.[Double] Then
                list.Add(New TextDecoration() With {.Location = TextDecorationLocation.Strikethrough, .PenOffset = 0.5})
                list.Add(New TextDecoration() With {.Location = TextDecorationLocation.Strikethrough, .PenOffset = -0.5})
            Else
                list.Add(New TextDecoration() With {.Location = TextDecorationLocation.Strikethrough})
            End If
        End If

        If fontProperties.UnderlineType <> Common.UnderlineTypes.None Then
            Dim und As New TextDecoration() With {.Location = TextDecorationLocation.Underline}
            ' The pen starts at 1.25 thick and becomes 3 for Thick kinds that have a dash style.
            ' For example, ThickDotted maps to Dot and then gets thickness 3, while Single keeps
            ' 1.25.
            Dim pn As New Pen
            pn.Thickness = 1.25
            If fontProperties.UnderlineColor IsNot Nothing Then pn.Brush = New SolidColorBrush(fontProperties.UnderlineColor.ToMediaColor)
            pn.DashStyle = ToDashStyle(fontProperties.UnderlineType)
            If pn.DashStyle IsNot Nothing AndAlso fontProperties.UnderlineType.ToString.StartsWith("Thick") Then pn.Thickness = 3
            ' The pen is attached only when it has a colour or real dashes. DashStyles.Solid has
            ' no dashes, so an uncoloured solid underline keeps WPF's default pen and the 1.25
            ' thickness is dropped.
            If pn.Brush IsNot Nothing OrElse (pn.DashStyle IsNot Nothing AndAlso pn.DashStyle.Dashes.Count > 0) Then
                und.Pen = pn
            End If
            ' A double underline clones the line: the copy sits at offset -0.3 and the original
            ' moves to 1.7, two units apart.
            If fontProperties.UnderlineType = Common.UnderlineTypes.[Double] Then
                Dim und2 = und.Clone
                und2.PenOffset = -0.3
                und.PenOffset = 1.7
                list.Add(und2)
            End If
            list.Add(und)
        End If
        If list.Count > 0 Then
            Return list
        End If
        ' Returns Nothing instead of an empty list, which CreateSetterList detects with
        ' IsNullOrEmpty.
        Return Nothing
    End Function

    Private Function ToDashStyle(underlineType As Common.UnderlineTypes) As DashStyle
        Select Case underlineType
            Case Common.UnderlineTypes.DashDotDotted, Common.UnderlineTypes.ThickDashDotDotted
                Return DashStyles.DashDotDot
            Case Common.UnderlineTypes.DashDotted, Common.UnderlineTypes.ThickDashDotted
                Return DashStyles.DashDot
            Case Common.UnderlineTypes.Dashed, Common.UnderlineTypes.ThickDashed
                Return DashStyles.Dash
            Case Common.UnderlineTypes.Dotted, Common.UnderlineTypes.ThickDotted
                Return DashStyles.Dot
            Case Common.UnderlineTypes.LongDashed, Common.UnderlineTypes.ThickLongDashed
                ' Long dashes use the dash array defined on FontProperties, starting at offset 1.
                Return New DashStyle(FontProperties.LongDashDashes, 1)
            ' Plain kinds return Solid. Kinds not listed return Nothing, so their underline gets
            ' neither dashes nor the thick pen.
            Case Common.UnderlineTypes.[Single], Common.UnderlineTypes.[Double], Common.UnderlineTypes.None
                Return DashStyles.Solid
            Case Else
                Return Nothing
        End Select
    End Function

    ''' <summary>
    ''' Returns the Thick-prefixed rich-edit underline type, found by name, when thickness is
    ''' exactly 3; for example, Dotted becomes ThickDotted. Any other thickness returns the type
    ''' unchanged.
    ''' </summary>
    Private Function NormalOrTickUnderlyneType(thickness As Double, uType As UnderlineType) As Object
        If thickness = 3 Then
            Return (String.Format("Thick{0}", uType.ToString)).CronoSerialize.CronoDeserialize(Of UnderlineType)
        Else
            Return uType
        End If
    End Function
End Module
