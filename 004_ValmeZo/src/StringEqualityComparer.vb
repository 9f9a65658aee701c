''' <summary>
''' Compares texts ignoring case (culture-invariant); Nothing equals only Nothing.
''' </summary>
Public Class StringEqualityComparer
    Implements IEqualityComparer(Of String)

    ''' <summary>
    ''' Case is ignored with invariant culture rules, so "Key" equals "KEY"; two Nothing values are
    ''' equal.
    ''' </summary>
    Public Overloads Function Equals(x As String, y As String) As Boolean Implements IEqualityComparer(Of String).Equals
        Return StringComparer.InvariantCultureIgnoreCase.Equals(x, y)
    End Function

    ''' <summary>
    ''' Strings differing only in case hash alike to match Equals; Nothing hashes to 0 instead of
    ''' reaching StringComparer.
    ''' </summary>
    Public Overloads Function GetHashCode(obj As String) As Integer Implements IEqualityComparer(Of String).GetHashCode
        Return If(obj Is Nothing, 0, StringComparer.InvariantCultureIgnoreCase.GetHashCode(obj))
    End Function

End Class
