' Converts Drawing colors to NamedColor through ToHex's '#'-prefixed ARGB hex, and back through
' the Name's bytes read as an integer.
Imports Sydadex.Sql

Public Module ExtensionesDeColor
	<Runtime.CompilerServices.Extension>
	Public Function ToHex(color As Drawing.Color) As String
		' Padding keeps eight digits: transparent blue, ARGB 000000FF, formats as FF and becomes
		' '#000000FF'.
		Return String.Format("#{0}", ("00000000" & color.ToArgb.ToString("X")).Right(8))
	End Function

	<Runtime.CompilerServices.Extension>
	Public Function ToDrawingColor(namedColor As NamedColor) As Drawing.Color
		Return Drawing.Color.FromArgb(namedColor.Name.ToByteArray.ToInteger)
	End Function

	<Runtime.CompilerServices.Extension>
	Public Function ToNamedColor(drawingColor As System.Drawing.Color) As NamedColor
		Return New NamedColor(drawingColor.ToHex)
	End Function

End Module
