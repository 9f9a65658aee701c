Namespace Global.Sydadex.Sql
    ''' <summary>
    ''' Length a string property must have; PadLeft gives the character shorter values are
    ''' padded with on the left.
    ''' </summary>
    <AttributeUsage(AttributeTargets.Property Or AttributeTargets.Field)>
    Public Class StringValidationAttribute
        Inherits Attribute

        Public ReadOnly Property Length As Integer
        Public Property PadLeft As String

        Public Sub New(length As Integer)
            Me.Length = length
        End Sub

        ''' <summary>The value padded (when PadLeft is set) and checked against Length.</summary>
        Public Function Apply(value As String) As String
            If value Is Nothing Then Return Nothing
            If Not String.IsNullOrEmpty(PadLeft) Then value = value.PadLeft(Length, PadLeft(0))
            If value.Length > Length Then Throw New ArgumentException($"{value} ({Length})")
            Return value
        End Function
    End Class
End Namespace
