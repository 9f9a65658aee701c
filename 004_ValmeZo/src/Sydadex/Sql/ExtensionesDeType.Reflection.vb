Imports System.ComponentModel
Imports System.Globalization
Imports System.Reflection
Imports System.Runtime.CompilerServices

Namespace Global.Sydadex.Sql

    ''' <summary>
    ''' Types: creating instances (through the service locator for interfaces and abstract
    ''' classes), converting values, attributes and the shape of generic and enumerable types.
    ''' </summary>
    Partial Public Module ExtensionesDeType

#Region "Service locator"

        ''' <summary>
        ''' The class that can be instantiated as the type (itself, or the single class of the
        ''' product's loaded assemblies that implements or derives from it).
        ''' </summary>
        <Extension>
        Public Function ConcreteType(t As Type) As Type
            Return CurrentDomain.ConcreteType(t)
        End Function

        <Extension>
        Public Function ConcreteTypes(t As Type) As IEnumerable(Of Type)
            Return CurrentDomain.ConcreteTypes(t)
        End Function

        ''' <summary>
        ''' A new instance of the concrete class of the type: built with the parameter when the class
        ''' has a constructor that takes it, and with the constructor without arguments when the
        ''' parameter is Nothing. Nothing when no class implements the type.
        ''' </summary>
        <Extension>
        Public Function Create(t As Type, Optional parameter As Object = Nothing) As Object
            Dim concrete = ConcreteType(t)
            If concrete Is Nothing Then Return Nothing
            If parameter Is Nothing Then Return Activator.CreateInstance(concrete, nonPublic:=True)
            Dim ctor = concrete.GetConstructors(BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.Instance).
                               FirstOrDefault(Function(c) c.GetParameters().Length = 1 AndAlso c.GetParameters()(0).ParameterType.IsInstanceOfType(parameter))
            If ctor Is Nothing Then Throw New MissingMethodException(concrete.FullName, $".ctor({parameter.GetType().Name})")
            Return ctor.Invoke({parameter})
        End Function

        <Extension>
        Public Function HasConstructorOf(t As Type, parameterType As Type) As Boolean
            Return t IsNot Nothing AndAlso t.GetConstructors().Any(Function(c) c.GetParameters().Length = 1 AndAlso c.GetParameters()(0).ParameterType.IsAssignableFrom(parameterType))
        End Function

        ''' <summary>
        ''' A new instance of the type built by the first public constructor that fits the arguments.
        ''' </summary>
        Public Function InvokeConstructor(t As Type, ParamArray parameters() As Object) As Object
            Return Global.ValmeZo.ExtensionesDeType.InvokeConstructor(t, If(parameters, Array.Empty(Of Object)))
        End Function

        ''' <summary>
        ''' The class that derives from the generic class built with the type ("a class that is a
        ''' PropertyEditor(Of String)"), or Nothing.
        ''' </summary>
        <Extension>
        Public Function FindConstruction(t As Type, genericDefinition As Type) As Type
            If t Is Nothing OrElse genericDefinition Is Nothing Then Return Nothing
            Dim constructed = genericDefinition.MakeGenericType(t)
            Return CurrentDomain.ConcreteTypes(constructed).FirstOrDefault(Function(c) c.BaseType Is constructed)
        End Function

        ''' <summary>
        ''' A new empty List(Of T) of the type.
        ''' </summary>
        <Extension>
        Public Function CreateList(itemType As Type) As IList
            Return CType(Activator.CreateInstance(GetType(List(Of )).MakeGenericType(If(itemType, GetType(Object)))), IList)
        End Function

        ''' <summary>
        ''' A new collection of the type holding the items, each converted to the item type as
        ''' CreateFrom converts it: a List(Of T) when the type is an interface a List(Of T) implements
        ''' (IEnumerable(Of T), IList(Of T)...), an array for an array type, otherwise a new instance
        ''' of the type itself (a list or collection class with a constructor without parameters).
        ''' </summary>
        <Extension>
        Public Function CreateEnumerable(t As Type, items As IEnumerable, Optional baseDirectory As GenericPathString = Nothing) As IList
            Dim itemType = If(GenericArgumentType(t), GetType(Object))
            Dim list = CreateList(itemType)
            If items IsNot Nothing Then
                For Each item In items
                    list.Add(If(item Is Nothing OrElse itemType.IsInstanceOfType(item), item, CreateFrom(itemType, item, baseDirectory)))
                Next
            End If
            If t Is Nothing OrElse t.IsAssignableFrom(list.GetType()) Then Return list
            If t.IsArray Then
                Dim arr = Array.CreateInstance(itemType, list.Count)
                list.CopyTo(arr, 0)
                Return arr
            End If
            Dim result = CType(Activator.CreateInstance(t), IList)
            For Each item In list
                result.Add(item)
            Next
            Return result
        End Function

#End Region

#Region "Conversion"

        ''' <summary>
        ''' The value as the type, converted as the documents convert it (SdlSerializer.ConvertValue:
        ''' scalars from text, lists, expressions, objects built from the value; relative paths from
        ''' the base directory); for other types, by their conversion operators or type converter
        ''' (a WPF colour from "#FF3C3C3C").
        ''' </summary>
        <Extension>
        Public Function CreateFrom(t As Type, value As Object, Optional baseDirectory As GenericPathString = Nothing) As Object
            Try
                Return SdlSerializer.ConvertValue(value, t, baseDirectory)
            Catch ex As SydadexException When value IsNot Nothing
                Dim op = FindConversion(t, value.GetType())
                If op IsNot Nothing Then Return op.Invoke(Nothing, {value})
                Dim converter = TypeDescriptor.GetConverter(t)
                If converter.CanConvertFrom(value.GetType()) AndAlso converter.IsValid(value) Then
                    Return converter.ConvertFrom(Nothing, CultureInfo.InvariantCulture, value)
                End If
                Throw
            End Try
        End Function

        ''' <summary>
        ''' Like CreateFrom, Nothing when the value cannot be converted.
        ''' </summary>
        <Extension>
        Public Function TryCreateFrom(t As Type, value As Object, Optional baseDirectory As GenericPathString = Nothing) As Object
            Try
                Return CreateFrom(t, value, baseDirectory)
            Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
                Return Nothing
            End Try
        End Function

        Private Function FindConversion(target As Type, source As Type) As MethodInfo
            Return target.GetMethods(BindingFlags.Public Or BindingFlags.Static).Concat(source.GetMethods(BindingFlags.Public Or BindingFlags.Static)).
                          FirstOrDefault(Function(m) (m.Name = "op_Implicit" OrElse m.Name = "op_Explicit") AndAlso
                                                     target.IsAssignableFrom(m.ReturnType) AndAlso
                                                     m.GetParameters().Length = 1 AndAlso m.GetParameters()(0).ParameterType.IsAssignableFrom(source))
        End Function

        ''' <summary>
        ''' The value a variable of the type has before it is set (Nothing for reference types).
        ''' </summary>
        <Extension>
        Public Function DefaultValue(t As Type) As Object
            Return If(t IsNot Nothing AndAlso t.IsValueType AndAlso Nullable.GetUnderlyingType(t) Is Nothing, Activator.CreateInstance(t), Nothing)
        End Function

        ''' <summary>
        ''' The members of the enumeration T.
        ''' </summary>
        Public Function GetEnumValues(Of T)() As IEnumerable(Of T)
            Return [Enum].GetValues(GetType(T)).Cast(Of T)().ToList()
        End Function

        <Extension>
        Public Function GetEnumerationValues(t As Type) As IEnumerable
            Return [Enum].GetValues(t)
        End Function

#End Region

#Region "Attributes and members"

        <Extension>
        Public Function GetAttribute(Of A As Attribute)(member As MemberInfo) As A
            Return If(member Is Nothing, Nothing, member.GetCustomAttributes(GetType(A), True).OfType(Of A).FirstOrDefault())
        End Function

        <Extension>
        Public Function HasAttribute(Of A As Attribute)(member As MemberInfo) As Boolean
            Return member IsNot Nothing AndAlso member.IsDefined(GetType(A), True)
        End Function

        <Extension>
        Public Function GetAttribute(Of A As Attribute)(asm As Assembly) As A
            Return If(asm Is Nothing, Nothing, asm.GetCustomAttributes(GetType(A)).OfType(Of A).FirstOrDefault())
        End Function

        <Extension>
        Public Function HasAttribute(Of A As Attribute)(asm As Assembly) As Boolean
            Return asm IsNot Nothing AndAlso asm.IsDefined(GetType(A))
        End Function

        ''' <summary>
        ''' The text of the member's description attribute, or its name when it has none.
        ''' </summary>
        <Extension>
        Public Function GetDescription(member As MemberInfo) As String
            If member Is Nothing Then Return Nothing
            Return If(member.GetAttribute(Of System.ComponentModel.DescriptionAttribute)()?.Description, member.Name)
        End Function

        ''' <summary>
        ''' The public properties of the type, those of the interfaces an interface inherits too (the
        ''' most derived first, each name once).
        ''' </summary>
        <Extension>
        Public Function GetAllProperties(t As Type) As PropertyInfo()
            If t Is Nothing Then Return Array.Empty(Of PropertyInfo)()
            Dim all As IEnumerable(Of PropertyInfo) = t.GetProperties(BindingFlags.Public Or BindingFlags.Instance)
            If t.IsInterface Then all = all.Concat(t.GetInterfaces().SelectMany(Function(i) i.GetProperties(BindingFlags.Public Or BindingFlags.Instance)))
            Return all.GroupBy(Function(p) p.Name, StringComparer.OrdinalIgnoreCase).Select(Function(g) g.First()).ToArray()
        End Function

        ''' <summary>
        ''' The public property of that name, instance or shared, ignoring case.
        ''' </summary>
        <Extension>
        Public Function GetPropertyByName(t As Type, name As String) As PropertyInfo
            If t Is Nothing OrElse name Is Nothing Then Return Nothing
            Return If(t.GetAllProperties().FirstOrDefault(Function(p) String.Equals(p.Name, name, StringComparison.OrdinalIgnoreCase)),
                      t.GetProperty(name, BindingFlags.Public Or BindingFlags.Static Or BindingFlags.FlattenHierarchy Or BindingFlags.IgnoreCase))
        End Function

#End Region

#Region "Shape"

        <Extension>
        Public Function IsNullableType(t As Type) As Boolean
            Return t IsNot Nothing AndAlso Nullable.GetUnderlyingType(t) IsNot Nothing
        End Function

        <Extension>
        Public Function IsAnonymousType(t As Type) As Boolean
            Return t IsNot Nothing AndAlso t.IsDefined(GetType(CompilerGeneratedAttribute), False) AndAlso t.Name.Contains("AnonymousType")
        End Function

        ''' <summary>
        ''' True for the enumerable types but String.
        ''' </summary>
        <Extension>
        Public Function IsEnumerableType(t As Type) As Boolean
            Return t IsNot Nothing AndAlso t IsNot GetType(String) AndAlso GetType(IEnumerable).IsAssignableFrom(t)
        End Function

        ''' <summary>
        ''' True for the types that are an IEnumerable(Of T) but String.
        ''' </summary>
        <Extension>
        Public Function IsGenericEnumerableType(t As Type) As Boolean
            Return t IsNot Nothing AndAlso t IsNot GetType(String) AndAlso EnumerableInterface(t) IsNot Nothing
        End Function

        Private Function EnumerableInterface(t As Type) As Type
            If t.IsGenericType AndAlso t.GetGenericTypeDefinition() Is GetType(IEnumerable(Of )) Then Return t
            Return t.GetInterfaces().FirstOrDefault(Function(i) i.IsGenericType AndAlso i.GetGenericTypeDefinition() Is GetType(IEnumerable(Of )))
        End Function

        ''' <summary>
        ''' The type of the items of an IEnumerable(Of T) (of an array, its element type), or else the
        ''' first type argument of a generic type; Nothing otherwise.
        ''' </summary>
        <Extension>
        Public Function GenericArgumentType(t As Type) As Type
            If t Is Nothing Then Return Nothing
            If t.IsArray Then Return t.GetElementType()
            Dim e = If(t Is GetType(String), Nothing, EnumerableInterface(t))
            If e IsNot Nothing Then Return e.GetGenericArguments()(0)
            Return If(t.IsGenericType, t.GetGenericArguments()(0), Nothing)
        End Function

        ''' <summary>
        ''' True when the type is, or derives from, a type built from the generic definition.
        ''' </summary>
        <Extension>
        Public Function IsSpecificTypeOf(t As Type, genericDefinition As Type) As Boolean
            Return SpecificTypeOf(t, genericDefinition) IsNot Nothing
        End Function

        Private Function SpecificTypeOf(t As Type, genericDefinition As Type) As Type
            Dim current = t
            While current IsNot Nothing
                If current.IsGenericType AndAlso current.GetGenericTypeDefinition() Is genericDefinition Then Return current
                current = current.BaseType
            End While
            Return t?.GetInterfaces().FirstOrDefault(Function(i) i.IsGenericType AndAlso i.GetGenericTypeDefinition() Is genericDefinition)
        End Function

        ''' <summary>
        ''' The type argument of the generic type the type is built from or derives from (the T of a
        ''' StringDictionary(Of T)).
        ''' </summary>
        <Extension>
        Public Function SpecificArgumentType(t As Type) As Type
            Dim current = t
            While current IsNot Nothing AndAlso Not current.IsGenericType
                current = current.BaseType
            End While
            Return current?.GetGenericArguments().FirstOrDefault()
        End Function

        <Extension>
        Public Function MakeSpecificType(genericDefinition As Type, ParamArray typeArguments() As Type) As Type
            Return genericDefinition.MakeGenericType(typeArguments)
        End Function

        ''' <summary>
        ''' The name as written in code: "List(Of String)" rather than "List`1".
        ''' </summary>
        <Extension>
        Public Function CommonName(t As Type) As String
            If t Is Nothing Then Return Nothing
            If Not t.IsGenericType Then Return t.Name
            Return $"{t.Name.Split("`"c)(0)}(Of {String.Join(", ", t.GetGenericArguments().Select(Function(a) a.CommonName()))})"
        End Function

        ''' <summary>
        ''' True when the type implements the interface (a generic definition matches any type built
        ''' from it).
        ''' </summary>
        <Extension>
        Public Function [Implements](t As Type, interfaceType As Type) As Boolean
            If t Is Nothing OrElse interfaceType Is Nothing Then Return False
            If interfaceType.IsGenericTypeDefinition Then Return SpecificTypeOf(t, interfaceType) IsNot Nothing
            Return interfaceType.IsInterface AndAlso interfaceType.IsAssignableFrom(t)
        End Function

        <Extension>
        Public Function [Implements](Of I)(t As Type) As Boolean
            Return t.Implements(GetType(I))
        End Function

        ''' <summary>
        ''' True when the type derives from the class (a generic definition matches any type built
        ''' from it).
        ''' </summary>
        <Extension>
        Public Function [Inherits](t As Type, baseType As Type) As Boolean
            If t Is Nothing OrElse baseType Is Nothing OrElse t Is baseType Then Return False
            If baseType.IsGenericTypeDefinition Then Return SpecificTypeOf(t.BaseType, baseType) IsNot Nothing
            Return t.IsSubclassOf(baseType)
        End Function

        <Extension>
        Public Function [Inherits](Of TBase)(t As Type) As Boolean
            Return t.Inherits(GetType(TBase))
        End Function

        <Extension>
        Public Function InheritsOrImplements(t As Type, other As Type) As Boolean
            If t Is Nothing OrElse other Is Nothing Then Return False
            Return t Is other OrElse other.IsAssignableFrom(t) OrElse t.Inherits(other) OrElse t.Implements(other)
        End Function

#End Region

    End Module

End Namespace
