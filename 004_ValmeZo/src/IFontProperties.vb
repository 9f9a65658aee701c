''' <summary>
''' Declares font settings whose type-level attributes cover empty and default values, with None as
''' the declared default for both UnderlineType and StrikeoutType; FontSize is nullable.
''' </summary>
<Sql.SDL("FONT PROPERTIES", Sql.SerializationModes.Economy)>
<Sql.DontSerializeEmpty>
<Sql.DontSerializeDefaultValue>
Public Interface IFontProperties
    Property AllCapitals As Boolean
    Property IsBold As Boolean
    Property IsItalic As Boolean
    Property ForegroundColor As NamedColor
    Property FontName As String
    Property FontSize As Double?
    <Sql.DefaultValue(UnderlineTypes.None)> Property UnderlineType As UnderlineTypes
    Property UnderlineColor As NamedColor
    <Sql.DefaultValue(StrikeoutTypes.None)> Property StrikeoutType As StrikeoutTypes
    Property Subscript As Boolean
    Property Superscript As Boolean
End Interface

''' <summary>
''' A layout node holds child ILayout items as well as a DataPanel, so layouts can nest to any
''' depth; ItemWidth and ItemHeight are strings, not numbers.
''' </summary>
Public Interface ILayout
    Property Orientation As LayoutOrientation
    Property ItemWidth As String
    Property ItemHeight As String
    Property Items As IEnumerable(Of ILayout)
    Property DataPanel As IPanel
End Interface
