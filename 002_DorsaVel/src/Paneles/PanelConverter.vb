Imports System.Globalization
Imports System.Windows.Markup
Imports ValmeZo

Namespace Paneles
''' <summary>
''' {PanelConverter} of the filter panel, by ConverterParameter: NoNull (the value is set),
''' MonoValue (a simple predicate whose operator takes one value), MultiTable (an expression over more
''' than one table), Never (Visibility.Collapsed); without a parameter, the CronoSQL text of the
''' predicate.
''' </summary>
<MarkupExtensionReturnType(GetType(IValueConverter))>
Public Class PanelConverter
    Inherits MarkupExtension
    Implements IValueConverter

    Public Overrides Function ProvideValue(serviceProvider As IServiceProvider) As Object
        Return Me
    End Function

    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
        Select Case CStr(parameter)
            Case "NoNull"
                Return value IsNot Nothing
            Case "MonoValue"
                Dim p = TryCast(value, Predicate)
                Return p IsNot Nothing AndAlso p.Operator.EsSimple
            Case "MultiTable"
                Dim exp = TryCast(value, IExpression)
                Return exp IsNot Nothing AndAlso exp.TablesUsed.Count > 1
            Case "Never"
                Return Visibility.Collapsed
            Case Else
                Return TryCast(value, IExpression)?.CronoSql
        End Select
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        Return Binding.DoNothing
    End Function
End Class
End Namespace
