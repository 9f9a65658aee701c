Imports Sydadex.Sql

''' <summary>
''' Ejemplo
''' 
''' SELECT s.Nombre as Sucursal, e.Nombre as Empresa, FechaEmision, Clave, Importe, StatusCobro, StatusPago, Direccion1 
''' FROM Acum INNER JOIN Sucursal s
'''      ON s.ID = Acum.Sucursal  INNER JOIN Empresa e ON e.ID = s.Empresa
''' BUNDLE ON Clave 
'''     BUNDLE COLUMN Importe FUNCTION SUM 
'''     BUNDLE COLUMN StatusCobro CALCULATE 
'''     BUNDLE COLUMN StatusPago   NONE
'''     BUNDLE COLUMN Direccion1  REMOVE
''' 
''' </summary>
<SDL("BUNDLE")>
Public Class BundleColumn

    Public Property BundleType As BundleType

    ''' <summary>
    ''' Used only when BundleType is Function.
    ''' </summary>
    Public Property AggregationFunction As AggregationFunction = AggregationFunction.Sum


    ''' <summary>
    ''' Emits this column's bundle clause. None yields Nothing, so no clause is written, while
    ''' Ignore writes "BUNDLE NONE". An unlisted mode throws.
    ''' </summary>
    Function SydadexSql() As String

        Select Case BundleType

            Case BundleType.None
                Return Nothing

            Case BundleType.Calculate
                Return "BUNDLE CALCULATE"

            Case BundleType.Function
                ' Only this branch goes through NoTranslate. The name is lowercased, so Sum
                ' gives "BUNDLE FUNCTION sum".
                Return NoTranslate($"BUNDLE FUNCTION {AggregationFunction.ToString.ToLower}")

            Case BundleType.Ignore
                Return "BUNDLE NONE"

            Case BundleType.Remove
                Return "BUNDLE REMOVE"

            Case Else
                Throw New NotExpectedException()

        End Select

    End Function

End Class
