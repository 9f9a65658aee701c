Imports System.Globalization
Imports System.Windows.Markup
Imports ValmeZo

Namespace Converters
''' <summary>
''' {CronoConverter} with a condition as ConverterParameter: "Not" negates a Boolean; "Name=Value"
''' compares the value (or its property Name) with Value as text; IsMultiPredicate, IsMultiNot (a
''' group that is not inverted), IsMultiNotAnd (a group that does not join with And) and
''' IsMultiDistinctFromOne (a group with other than one condition) test a filter; any other name
''' reads that Boolean property of the value.
''' </summary>
<MarkupExtensionReturnType(GetType(IValueConverter))>
Public Class CronoConverter
    Inherits MarkupExtension
    Implements IValueConverter

    Public Overrides Function ProvideValue(serviceProvider As IServiceProvider) As Object
        Return Me
    End Function

    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
        Dim condicion = CStr(parameter)
        Dim multi = TryCast(value, MultiPredicate)
        Select Case condicion
            Case Nothing, ""
                Return value
            Case "Not"
                Return Not CBool(If(value, False))
            Case "IsMultiPredicate"
                Return multi IsNot Nothing
            Case "IsMultiNot"
                Return multi IsNot Nothing AndAlso Not multi.IsInverted
            Case "IsMultiNotAnd"
                Return multi IsNot Nothing AndAlso multi.UnionType <> TiposUnionFiltros.And
            Case "IsMultiDistinctFromOne"
                Return multi IsNot Nothing AndAlso multi.Predicados.Count <> 1
        End Select
        If condicion.Contains("="c) Then
            Dim nombre = condicion.Substring(0, condicion.IndexOf("="c))
            Dim esperado = condicion.Substring(condicion.IndexOf("="c) + 1)
            Dim prop = value?.GetType.GetProperty(nombre)
            Dim actual = If(prop IsNot Nothing, prop.GetValue(value), value)
            Return String.Equals($"{actual}", esperado, StringComparison.OrdinalIgnoreCase)
        End If
        Dim booleana = value?.GetType.GetProperty(condicion)
        Return booleana IsNot Nothing AndAlso CBool(If(booleana.GetValue(value), False))
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        If CStr(parameter) = "Not" Then Return Not CBool(If(value, False))
        Return Binding.DoNothing
    End Function
End Class
End Namespace
