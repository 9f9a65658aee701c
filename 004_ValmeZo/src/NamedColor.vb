Imports Sydadex.Sql

''' <summary>
''' A colour kept by its name: a known colour name ("White") or its #AARRGGBB text, so that
''' documents store it as written and every view can turn it into its own colour type.
''' </summary>
Public Class NamedColor

    Public Sub New()
    End Sub

    Public Sub New(name As String)
        Me.Name = name
    End Sub

    ''' <summary>
    ''' The opaque colour of the components, as #FFRRGGBB.
    ''' </summary>
    Public Sub New(r As Integer, g As Integer, b As Integer)
        Me.Name = Drawing.Color.FromArgb(255, r, g, b).ToHex()
    End Sub

    Public Property Name As String

    ''' <summary>
    ''' True when the colour shows nothing: no name, "Transparent", or a #AARRGGBB text whose
    ''' alpha is 00.
    ''' </summary>
    Public ReadOnly Property IsTransparent As Boolean
        Get
            If String.IsNullOrWhiteSpace(Name) Then Return True
            Dim text = Name.Trim()
            If text.StartsWith("#") Then Return text.Length = 9 AndAlso text.Substring(1, 2) = "00"
            Return Drawing.Color.FromName(text).A = 0
        End Get
    End Property

    Public Overrides Function Equals(obj As Object) As Boolean
        Dim other = TryCast(obj, NamedColor)
        Return other IsNot Nothing AndAlso String.Equals(Me.Name, other.Name, StringComparison.OrdinalIgnoreCase)
    End Function

    Public Overrides Function GetHashCode() As Integer
        Return If(Name Is Nothing, 0, StringComparer.OrdinalIgnoreCase.GetHashCode(Name))
    End Function

    Public Shared Operator =(a As NamedColor, b As NamedColor) As Boolean
        If a Is Nothing Then Return b Is Nothing
        Return a.Equals(b)
    End Operator

    Public Shared Operator <>(a As NamedColor, b As NamedColor) As Boolean
        Return Not a = b
    End Operator

    Public Overrides Function ToString() As String
        Return Name
    End Function

End Class
