Imports System.Reflection
Imports System.Runtime.CompilerServices

Namespace Global.Sydadex.Sql

    ''' <summary>
    ''' Reading and setting properties through reflection.
    ''' </summary>
    Public Module ExtensionesDePropertyInfo

        ''' <summary>
        ''' Sets the property, the value converted to its type first (see CreateFrom).
        ''' </summary>
        <Extension>
        Public Sub [Set](prop As PropertyInfo, instance As Object, value As Object)
            prop.SetValue(instance, prop.PropertyType.CreateFrom(value))
        End Sub

        <Extension>
        Public Function [Get](prop As PropertyInfo, instance As Object) As Object
            Return prop.GetValue(instance)
        End Function

        <Extension>
        Public Function IsEnumerable(prop As PropertyInfo) As Boolean
            Return prop IsNot Nothing AndAlso prop.PropertyType.IsEnumerableType()
        End Function

        <Extension>
        Public Function IsGenericEnumerable(prop As PropertyInfo) As Boolean
            Return prop IsNot Nothing AndAlso prop.PropertyType.IsGenericEnumerableType()
        End Function

        <Extension>
        Public Function IsNotNull(prop As PropertyInfo, instance As Object) As Boolean
            Return prop.GetValue(instance) IsNot Nothing
        End Function

    End Module

End Namespace
