Imports System.Globalization
Imports System.Windows.Markup

Namespace MarkupExtensions
''' <summary>
''' {mq:Countries}: the names of the countries known to the system, in English, sorted.
''' </summary>
<MarkupExtensionReturnType(GetType(IEnumerable(Of String)))>
Public Class Countries
    Inherits MarkupExtension

    ''' <summary>
    ''' The list is built once, on the first ProvideValue. Every use receives that same List
    ''' instance, so a change made through one use is seen by all.
    ''' </summary>
    Private Shared ReadOnly Names As New Lazy(Of List(Of String))(
        Function() CultureInfo.GetCultures(CultureTypes.SpecificCultures).
            Select(Function(c)
                       Try
                           ' The RegionInfo constructor throws ArgumentException for a culture it
                           ' cannot map to a region. Such cultures give Nothing here, which the
                           ' Where below drops. Distinct is needed because several cultures share
                           ' one region, for example en-US and es-US.
                           Return New RegionInfo(c.Name).EnglishName
                       Catch ex As ArgumentException
                           Return Nothing
                       End Try
                   End Function).
            Where(Function(n) Not String.IsNullOrEmpty(n)).
            Distinct(StringComparer.OrdinalIgnoreCase).
            OrderBy(Function(n) n, StringComparer.OrdinalIgnoreCase).
            ToList)

    Public Overrides Function ProvideValue(serviceProvider As IServiceProvider) As Object
        Return Names.Value
    End Function
End Class
End Namespace
