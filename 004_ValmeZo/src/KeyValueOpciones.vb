''' <summary>
''' One option of an option list: Key identifies it, Value is what it stands for (the value set, or
''' the text shown); NombreTipo is Value as text.
''' </summary>
Public Class KeyValueOpciones
    Public Property Key As String
    Public Property Value As Object

    Public ReadOnly Property NombreTipo As String
        Get
            Return If(Value?.ToString, Key)
        End Get
    End Property

    Public Overrides Function ToString() As String
        Return NombreTipo
    End Function
End Class
