' Hands out one shared instance per converter type, whether XAML names the type through this
' markup extension or code asks through the generic accessors. Every path ends in the shared Get.
' Get looks the type up in a process-wide concurrent dictionary. On a miss, it builds the instance
' through the type's parameterless constructor, public or not.
Imports System.Collections.Concurrent
Imports System.Reflection
Imports System.Windows.Data
Imports System.Windows.Markup
Imports Crono.Sql
Imports ValmeZo.Language

Namespace Converters
    Public Class ConverterHandlerExtension
        Inherits MarkupExtension

        ''' <summary>
        ''' Shared by all extension instances and threads, and keyed by converter type, so only one
        ''' instance per type is kept and reused.
        ''' </summary>
        Private Shared Converters As New ConcurrentDictionary(Of Type, Object)
        Private ReadOnly ConverterType As Type

        Public Sub New(t As Type)
            ConverterType = t
        End Sub

        Private Shared Function [Get](converterType As Type) As Object
            Try
                Return Converters.GetOrAdd(converterType, Function(t) NewConverter(converterType))
            Catch ex As Exception
                ' Any failure, such as a type without a parameterless constructor, is rethrown
                ' with the type's name, and the null-conditional still formats when the type is
                ' null.
                Throw New CronoException(String.Format(Literals.ErrorGettingParameter, converterType?.Name), ex, False)
            End Try
        End Function

        Private Shared Function [Get](Of T)() As T
            Return [Get](GetType(T))
        End Function

        Public Shared Function GetValueConverter(Of T As {Class, IValueConverter})() As T
            Return [Get](Of T)()
        End Function

        Public Shared Function GetMultiValueConverter(Of T As {Class, IMultiValueConverter})() As T
            Return [Get](Of T)()
        End Function

        Private Shared Function NewConverter(type As Type) As Object
            Return type.GetConstructor(BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic, Nothing, System.Type.EmptyTypes, Nothing).Invoke({})
        End Function

        Public Overrides Function ProvideValue(serviceProvider As IServiceProvider) As Object
            Return [Get](ConverterType)
        End Function

    End Class

End Namespace
