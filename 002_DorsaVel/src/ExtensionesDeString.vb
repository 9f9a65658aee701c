' Derives a light display colour from a string's hash code, and returns white for null or empty
' text.
Imports System.Runtime.CompilerServices
Imports System.Windows.Media

Public Module ExtensionesDeString

#Region "Funciones públicas"
    <Extension>
    Public Function ToColorFromHashCode(text As String) As Color
        If text.IsNullOrEmpty Then Return Colors.White

        Dim c As Integer = text.GetHashCode

        Dim hex As String = "#"
        ' The hash's three low bytes become the hex pairs in order, so a hash of &H123456 yields
        ' "#563412".
        For index As Integer = 0 To 2
            Dim x As Integer = (c >> ((index * 8)) And &HFF)
            hex &= ("00" & x.ToString("X")).Right(2)
        Next

        Dim color As Color = ColorConverter.ConvertFromString(hex)
        Dim maxValue As Object = Math.Max(color.R, Math.Max(color.G, color.B))
        Dim minValue As Object = Math.Min(color.R, Math.Min(color.G, color.B))
        Dim L As Object = (maxValue + minValue) / 2 / 255
        Dim thereshold As Double = 0.4
        If color.B > color.R AndAlso
           color.B > color.G Then
            thereshold = 0.6
        End If
        ' Lightness is (max+min)/2/255 over the channels, with a higher bar when blue dominates.
        ' Colours that are too dark retry on the hash's decimal text: "#563412" gives 52/255 ≈
        ' 0.2, which is below 0.4.
        If L < thereshold Then
            Return c.ToString.ToColorFromHashCode
        Else
            Return color
        End If
    End Function
#End Region

End Module
