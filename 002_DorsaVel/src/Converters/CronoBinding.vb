Imports System.Windows.Markup
Imports ValmeZo

Namespace Converters
''' <summary>
''' {CronoBinding}: the source of the option lists of the filter panel. Each option is a pair whose
''' Key.Value is the value set and whose Value.NombreTipo is the text shown.
''' </summary>
<MarkupExtensionReturnType(GetType(CronoBinding))>
Public Class CronoBinding
    Inherits MarkupExtension

    Public Overrides Function ProvideValue(serviceProvider As IServiceProvider) As Object
        Return Me
    End Function

    Private Shared Function Opcion(value As Object, texto As String) As KeyValuePair(Of KeyValueOpciones, KeyValueOpciones)
        Return New KeyValuePair(Of KeyValueOpciones, KeyValueOpciones)(New KeyValueOpciones With {.Key = value.ToString, .Value = value}, New KeyValueOpciones With {.Key = value.ToString, .Value = texto})
    End Function

    ''' <summary>How the filter of a column applies to its parent expression (FilterType).</summary>
    Public ReadOnly Property TiposDeResultado As IEnumerable(Of KeyValuePair(Of KeyValueOpciones, KeyValueOpciones))
        Get
            Return {FilterType.Where, FilterType.FilterBy, FilterType.CaseWhen, FilterType.RowOnly}.Select(Function(t) Opcion(t, New EnumItem(Of FilterType)(t).Display)).ToList
        End Get
    End Property

    ''' <summary>How the conditions of a group join (TiposUnionFiltros).</summary>
    Public ReadOnly Property TiposOperador As IEnumerable(Of KeyValuePair(Of KeyValueOpciones, KeyValueOpciones))
        Get
            Return {TiposUnionFiltros.And, TiposUnionFiltros.Or}.Select(Function(t) Opcion(t, If(t = TiposUnionFiltros.And, ValmeZo.Language.Literals.And, ValmeZo.Language.Literals.Or))).ToList
        End Get
    End Property
End Class
End Namespace
