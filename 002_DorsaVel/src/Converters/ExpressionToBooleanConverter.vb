' Reads a bound IExpression as a Boolean for display and, on the way back, wraps the edited value
' in a new CronoExpression.
Imports System.Windows.Data
Imports Crono.Sql
Imports ValmeZo
Imports System.Windows

Namespace Converters
    Public Class ExpressionToBooleanConverter
        Implements IValueConverter


        Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As Globalization.CultureInfo) As Object Implements IValueConverter.Convert
            ' Only constant expressions are evaluated. A non-constant expression, a value that is
            ' not an expression, or a constant whose value is not Boolean all give False.
            If TypeOf value Is IExpression AndAlso DirectCast(value, IExpression).IsConstant Then
                Dim val = DirectCast(value, IExpression).GetExpressionValue
                Return TypeOf val Is Boolean AndAlso val = True
            End If

            Return False
        End Function

        Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As Globalization.CultureInfo) As Object Implements IValueConverter.ConvertBack
            Return New CronoExpression(value)
        End Function

    End Class

End Namespace
