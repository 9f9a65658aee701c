' Converts between WPF media colors, System.Drawing colors, hex strings and NamedColor values, and
' offsets colors by the difference between two theme colors. The Drawing overloads convert to
' media colors, apply Media.Color.Subtract, then convert back, so both color types share the same
' arithmetic.
Imports System.Reflection
Imports System.Windows
Imports ValmeZo

''' <summary>
''' Extensiones de color
''' </summary>
Public Module ExtensionesDeColor


   ''' <summary>
   ''' Convierte un color a cadena hexadecimal (#AARRGGBB)
   ''' Incluye alpha
   ''' </summary>
   <Runtime.CompilerServices.Extension()>
   Public Function ToHex(color As Media.Color) As String
      ' Media.Color.ToString yields #AARRGGBB; for example, red with A=128 gives #80FF0000.
      Return Media.Color.FromArgb(color.A, color.R, color.G, color.B).ToString
   End Function

   ''' <summary>
   ''' Convierte un color a cadena hexadecimal (#RRGGBB)
   ''' Ignora el alpha
   ''' </summary>
   <Runtime.CompilerServices.Extension()>
   Public Function ToHexWithoutAlpha(color As Media.Color) As String
      ' X2 pads each channel to two uppercase hex digits; for example, R=10, G=0, B=255 gives
      ' #0A00FF.
      Return $"#{color.R.ToString("X2")}{color.G.ToString("X2")}{color.B.ToString("X2")}"
   End Function

   ''' <summary>
   ''' Convierte un color de System.Drawing en un color de mdia
   ''' </summary>
   <Runtime.CompilerServices.Extension()>
   Public Function ToMediaColor(color As System.Drawing.Color) As System.Windows.Media.Color
      Return Media.Color.FromArgb(color.A, color.R, color.G, color.B)
   End Function

   ''' <summary>
   ''' Convierte un color de media en un color de System.Drawing
   ''' </summary>
   <Runtime.CompilerServices.Extension()>
   Public Function ToDrawingColor(color As Media.Color) As System.Drawing.Color
      Return System.Drawing.Color.FromArgb(color.A, color.R, color.G, color.B)
   End Function

   <Runtime.CompilerServices.Extension()>
   Public Function Subtract(ByVal color1 As Media.Color, ByVal color2 As Media.Color) As Media.Color
      Return Media.Color.Subtract(color1, color2)
   End Function

   <Runtime.CompilerServices.Extension()>
   Public Function InterpolateThemeColor(ByVal color As Media.Color, ByVal themeMaincolor As Media.Color, ByVal themeSecondaryColor As Media.Color) As Media.Color
      ' Subtracts the main-minus-secondary theme difference from the color, using
      ' Media.Color.Subtract per channel for both steps.
      Return Subtract(color, Subtract(themeMaincolor, themeSecondaryColor))
   End Function

   <Runtime.CompilerServices.Extension()>
   Public Function InterpolateThemeColor(ByVal color As System.Drawing.Color, ByVal themeMaincolor As System.Drawing.Color, ByVal themeSecondaryColor As System.Drawing.Color) As System.Drawing.Color
      Return InterpolateThemeColor(color.ToMediaColor, themeMaincolor.ToMediaColor, themeSecondaryColor.ToMediaColor).ToDrawingColor
   End Function

   <Runtime.CompilerServices.Extension()>
   Public Function Subtract(ByVal color1 As System.Drawing.Color, ByVal color2 As System.Drawing.Color) As System.Drawing.Color
      Return Media.Color.Subtract(color1.ToMediaColor, color2.ToMediaColor).ToDrawingColor
   End Function

   <Runtime.CompilerServices.Extension()>
   Public Function ToMediaColor(namedColor As NamedColor) As Media.Color
      ' A null NamedColor yields Nothing, which for the Color structure is its default value with
      ' all channels zero.
      If namedColor Is Nothing Then Return Nothing
      Return Media.ColorConverter.ConvertFromString(namedColor.Name)
   End Function

   <Runtime.CompilerServices.Extension()>
   Public Function ToNamedColor(mediaColor As Media.Color) As NamedColor
      ' Scans the public static properties of Colors by reflection and returns the first one whose
      ' value equals the color. Colors that share a value, such as Aqua and Cyan, therefore
      ' resolve to whichever property reflection lists first. A color with no match falls back to
      ' its #AARRGGBB string.
      For Each colorProperty As PropertyInfo In GetType(Media.Colors).GetProperties()
         If CType(colorProperty.GetValue(Nothing), Media.Color) = mediaColor Then
            Return New NamedColor(colorProperty.Name)
         End If
      Next

      Return New NamedColor(mediaColor.ToString())
   End Function

End Module
