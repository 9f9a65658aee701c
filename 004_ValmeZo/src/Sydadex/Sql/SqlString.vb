Namespace Global.Sydadex.Sql
    ''' <summary>
    ''' Text of SydadexSql kept apart from plain strings; it converts to and from String.
    ''' </summary>
    Public Class SqlString
        Implements ISydadexSql

        Private ReadOnly Value As String

        Public Sub New(value As String)
            Me.Value = If(value, String.Empty)
        End Sub

        Public Function SydadexSql() As String Implements ISydadexSql.SydadexSql
            Return Value
        End Function

        Public Overrides Function ToString() As String
            Return Value
        End Function

        Public Shared Widening Operator CType(value As String) As SqlString
            Return New SqlString(value)
        End Operator

        Public Shared Widening Operator CType(value As SqlString) As String
            Return value?.Value
        End Operator
    End Class
End Namespace
