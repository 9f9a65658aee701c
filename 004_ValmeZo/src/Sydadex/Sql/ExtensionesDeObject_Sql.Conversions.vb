Imports System.Reflection
Imports System.Runtime.CompilerServices

Namespace Global.Sydadex.Sql

    ''' <summary>
    ''' Any object: defaults for Nothing, casts, conversions and membership.
    ''' </summary>
    Partial Public Module ExtensionesDeObject_Sql

        ''' <summary>
        ''' The object, or the value given when it is Nothing.
        ''' </summary>
        <Extension>
        Public Function IfIsNull(Of T)(obj As T, valueIfNull As T) As T
            Return If(obj Is Nothing, valueIfNull, obj)
        End Function

        <Extension>
        Public Function Cast(Of T)(obj As Object) As T
            Return CType(obj, T)
        End Function

        ''' <summary>
        ''' The object as T, or Nothing when it is not one.
        ''' </summary>
        <Extension>
        Public Function [TryCast](Of T As Class)(obj As Object) As T
            Return TryCast(obj, T)
        End Function

        ''' <summary>
        ''' The value converted to T (see CreateFrom).
        ''' </summary>
        <Extension>
        Public Function ConvertTo(Of T)(value As Object, Optional catalog As ICatalog = Nothing) As T
            Return CType(GetType(T).CreateFrom(value, catalog), T)
        End Function

        ''' <summary>
        ''' The value, or False when it has none.
        ''' </summary>
        <Extension>
        Public Function ByDefaultFalse(value As Boolean?) As Boolean
            Return If(value, False)
        End Function

        ''' <summary>
        ''' True when the text is one of the values (ignoring case).
        ''' </summary>
        <Extension>
        Public Function IsIn(text As String, ParamArray values() As String) As Boolean
            Return values IsNot Nothing AndAlso values.Any(Function(v) String.Equals(v, text, StringComparison.OrdinalIgnoreCase))
        End Function

        <Extension>
        Public Function IsIn(text As String, values As IEnumerable(Of String)) As Boolean
            Return values IsNot Nothing AndAlso values.Any(Function(v) String.Equals(v, text, StringComparison.OrdinalIgnoreCase))
        End Function

        <Extension>
        Public Function IsIn(t As Type, ParamArray types() As Type) As Boolean
            Return types IsNot Nothing AndAlso types.Contains(t)
        End Function

        <Extension>
        Public Function IsIn(t As Type, types As IEnumerable(Of Type)) As Boolean
            Return types IsNot Nothing AndAlso types.Contains(t)
        End Function

        <Extension>
        Public Function IsIn(Of T)(item As T, ParamArray values() As T) As Boolean
            Return values IsNot Nothing AndAlso values.Contains(item)
        End Function

        ''' <summary>
        ''' Sets the attribute of an XML element, or the public property of that name of any other
        ''' object.
        ''' </summary>
        Public Sub SetProperty(obj As Object, name As String, value As Object)
            If TypeOf obj Is XElement Then
                DirectCast(obj, XElement).SetAttributeValue(name, value)
                Return
            End If
            Dim prop = obj.GetType().GetPropertyByName(name)
            If prop Is Nothing Then Throw New MissingMemberException(obj.GetType().Name, name)
            prop.Set(obj, value)
        End Sub

    End Module

End Namespace
