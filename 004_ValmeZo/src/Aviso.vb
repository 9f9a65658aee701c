''' <summary>
''' Holds a text fixed at construction and hands it back unchanged from ToString.
''' </summary>
Public Class Aviso

    Private ReadOnly Texto As String
    Public Sub New(txt As String)
        Texto = txt
    End Sub

    Public Overrides Function ToString() As String
        Return Texto
    End Function

End Class
