' Turns a Type into EnumItem entries. An enum is read through EnumItem.GetValues with
' Crono.Sql.DescriptionAttribute. Any other type is read as its public static properties whose
' type equals the parameter type. The way back splits text on the parameter separator.
Imports System.Windows.Data
Imports System.Reflection
Imports Crono.Sql
Imports ValmeZo
Imports ValmeZo.Language

Namespace Converters
    Public Class EnumTypeToEnumItemCollectionConverter
        Implements IValueConverter


        Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As Globalization.CultureInfo) As Object Implements IValueConverter.Convert
            Dim val = TryCast(value, Type)
            Dim param = TryCast(parameter, Type)

            ' A null value gives an empty array instead of an error, so an unset binding produces
            ' no items.
            If value Is Nothing Then
                Return {}
            End If

            If Not TypeOf value Is Type Then
                Throw New CronoException(String.Format(Literals.AnoObjectOfTypeTypeWasExpectedButIsTypeParameterBetweenQuotes, value.GetType.ToString))
            End If

            If val.IsEnum Then
                Return EnumItem(Of Object).GetValues(GetType(Crono.Sql.DescriptionAttribute), value)
            Else
                ' The fallback accepts only a non-primitive value type as the parameter, such as a
                ' structure; a class, a primitive or a missing parameter throws.
                If val Is Nothing OrElse param Is Nothing OrElse Not param.IsValueType OrElse param.IsPrimitive Then
                    Throw New CronoException(String.Format(Literals.TheTypeParameterBetweenParenthesesIsNotEnumeration, val.ToString))
                Else
                    ' A class with Shared properties Red and Blue of the parameter's structure
                    ' type yields two items, each holding the property's current value and its
                    ' name.
                    Return val.GetProperties(BindingFlags.Public Or BindingFlags.Static).Where(Function(prop As PropertyInfo) prop.PropertyType Is param).
                        Select(Function(prop As PropertyInfo) New EnumItem(Of Object)(prop.GetValue(Nothing, Nothing), prop.Name))
                End If
            End If
        End Function

        Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As Globalization.CultureInfo) As Object Implements IValueConverter.ConvertBack
            If parameter Is Nothing Then parameter = " "
            ' Unless the separator is a space, spaces are stripped before splitting on the
            ' parameter, so "A, B" with "," gives {"A", "B"}. A null value gives an empty string.
            Dim texto = If(parameter.ToString = " ", value?.ToString, value?.ToString.Replace(" ", [String].Empty))
            Return If(value Is Nothing, [String].Empty, DirectCast(texto.Split(parameter.ToString), IEnumerable(Of String)).ToList)
        End Function

    End Class

End Namespace
