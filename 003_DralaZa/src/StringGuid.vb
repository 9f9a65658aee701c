''' <summary>
''' A GUID as text that is renewed on demand: a seed that tells its readers something has changed
''' since they last read it.
''' </summary>
Public Class StringGuid

    Public ReadOnly Property Value As String

    Public Sub New()
        Change()
    End Sub

    ''' <summary>
    ''' Takes a new GUID.
    ''' </summary>
    Public Sub Change()
        _Value = Guid.NewGuid.ToString
    End Sub

    Public Overrides Function ToString() As String
        Return Value
    End Function

    Public Shared Widening Operator CType(seed As StringGuid) As String
        Return seed?.Value
    End Operator

End Class
