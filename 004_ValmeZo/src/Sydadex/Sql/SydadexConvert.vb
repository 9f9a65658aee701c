Imports System.Globalization

Namespace Global.Sydadex.Sql

    ''' <summary>
    ''' Conversiones de valores: a texto serializado, a literal SQL y comparación por valor.
    ''' </summary>
    Public NotInheritable Class SydadexConvert

        Private Sub New()
        End Sub

        Public Shared Function SydadexSerialize(Of T)(value As T) As String
            Return ExtensionesDeObject_Sql.SydadexSerialize(value)
        End Function

        ''' <summary>
        ''' Nothing y DBNull son iguales entre sí; el resto se compara con Equals y, si no, por su
        ''' texto serializado (dos listas con los mismos elementos son iguales).
        ''' </summary>
        Public Shared Function IsEqual(a As Object, b As Object) As Boolean
            Dim aNull = a Is Nothing OrElse TypeOf a Is DBNull
            Dim bNull = b Is Nothing OrElse TypeOf b Is DBNull
            If aNull OrElse bNull Then Return aNull AndAlso bNull
            If a.Equals(b) Then Return True
            If a.GetType() IsNot b.GetType() Then Return False
            Try
                Return String.Equals(SydadexSerialize(a), SydadexSerialize(b))
            Catch ex As Exception
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Expresión constante del valor; una expresión se devuelve tal cual.
        ''' </summary>
        Public Shared Function CreateExpression(value As Object) As IExpression
            Return ExtensionesDeIExpression.AsExpression(value)
        End Function

        ''' <summary>
        ''' Igual que CreateExpression: el valor ya calculado pasa a ser una expresión.
        ''' </summary>
        Public Shared Function ToExpression(value As Object) As IExpression
            Return CreateExpression(value)
        End Function

        ''' <summary>
        ''' Literal SQL del valor: NULL, N'texto' con las comillas dobladas ('texto' en Ansi), fechas ISO 8601,
        ''' 1/0 para booleanos (TRUE/FALSE en Ansi), números en formato invariante y 0x... para binarios.
        ''' </summary>
        Public Shared Function ToSQL(value As Object, Optional dialect As SqlDialect = SqlDialect.Anything) As String
            If value Is Nothing OrElse TypeOf value Is DBNull Then Return "NULL"
            Select Case True
                Case TypeOf value Is String, TypeOf value Is Char, TypeOf value Is Guid
                    Return $"{If(dialect = SqlDialect.Ansi, "", "N")}'{value.ToString().Replace("'", "''")}'"
                Case TypeOf value Is Date
                    Return $"'{CDate(value).ToString("yyyy-MM-ddTHH:mm:ss.fff", CultureInfo.InvariantCulture)}'"
                Case TypeOf value Is DateTimeOffset
                    Return $"'{DirectCast(value, DateTimeOffset).ToString("yyyy-MM-ddTHH:mm:ss.fffzzz", CultureInfo.InvariantCulture)}'"
                Case TypeOf value Is TimeSpan
                    Return $"'{DirectCast(value, TimeSpan).ToString("c", CultureInfo.InvariantCulture)}'"
                Case TypeOf value Is Boolean
                    Return If(dialect = SqlDialect.Ansi, If(CBool(value), "TRUE", "FALSE"), If(CBool(value), "1", "0"))
                Case TypeOf value Is Byte()
                    Return "0x" & Convert.ToHexString(DirectCast(value, Byte()))
                Case TypeOf value Is [Enum]
                    Return Convert.ToInt64(value, CultureInfo.InvariantCulture).ToString(CultureInfo.InvariantCulture)
                Case TypeOf value Is IFormattable
                    Return DirectCast(value, IFormattable).ToString(Nothing, CultureInfo.InvariantCulture)
                Case Else
                    Return $"{If(dialect = SqlDialect.Ansi, "", "N")}'{value.ToString().Replace("'", "''")}'"
            End Select
        End Function

    End Class

End Namespace
