Imports System.Reflection
Imports System.Runtime.CompilerServices

Namespace Global.Sydadex.Sql
''' <summary>
''' What the SDL serializer knows about a type: its keyword, the type whose properties are written
''' and those properties in writing order.
''' </summary>
Partial Public Module ExtensionesDeType

    Private ReadOnly SerializablePropertiesCache As New Concurrent.ConcurrentDictionary(Of Type, PropertyInfo())

    ''' <summary>
    ''' The SDL attribute declared on the type itself (not inherited).
    ''' </summary>
    <Extension>
    Public Function SdlAttribute(t As Type) As SDLAttribute
        If t Is Nothing Then Return Nothing
        Return t.GetCustomAttributes(GetType(SDLAttribute), False).OfType(Of SDLAttribute).FirstOrDefault
    End Function

    <Extension>
    Public Function HasSdl(t As Type) As Boolean
        Return t.SdlAttribute IsNot Nothing
    End Function

    ''' <summary>
    ''' The keyword the type is written with: that of the type, else of its nearest base class or
    ''' interface that has one; Nothing when none has.
    ''' </summary>
    <Extension>
    Public Function SdlName(t As Type) As String
        Return t.SerializationType?.SdlAttribute?.Name
    End Function

    ''' <summary>
    ''' The type that gives the keyword and the properties: the type itself when it has SDL, else
    ''' its nearest base class with SDL, else of its interfaces with SDL the one that inherits the
    ''' others (a linked query is written as one, not as the query it also is), else the first.
    ''' </summary>
    <Extension>
    Public Function SerializationType(t As Type) As Type
        If t Is Nothing Then Return Nothing
        Dim b As Type = t
        While b IsNot Nothing
            If b.HasSdl Then Return b
            b = b.BaseType
        End While
        Dim withSdl = t.GetInterfaces.Where(Function(i) i.HasSdl).ToList
        Return If(withSdl.FirstOrDefault(Function(i) withSdl.All(Function(o) o.IsAssignableFrom(i))), withSdl.FirstOrDefault)
    End Function

    <Extension>
    Public Function IsSydadexSerializable(t As Type) As Boolean
        Return SdlSerializer.IsSerializableType(t)
    End Function

    <Extension>
    Public Function IsCronoSerializable(t As Type) As Boolean
        Return SdlSerializer.IsSerializableType(t)
    End Function

    ''' <summary>
    ''' The properties written for an object of the type: those of its SerializationType (the type
    ''' itself when it has none), public, readable and settable, not marked
    ''' NoSerialize or Parent, of a serializable type; a property hidden by a derived one counts once.
    ''' Ordered by SerializationOrder, then by the SerializationPriority of their type, then as declared.
    ''' </summary>
    <Extension>
    Public Function GetSerializableProperties(t As Type) As IEnumerable(Of PropertyInfo)
        If t Is Nothing Then Return Array.Empty(Of PropertyInfo)()
        Return SerializablePropertiesCache.GetOrAdd(t, AddressOf FindSerializableProperties)
    End Function

    Private Function FindSerializableProperties(t As Type) As PropertyInfo()
        Dim source As Type = If(t.SerializationType, t)
        Dim all As New List(Of PropertyInfo)
        Dim seen As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        Dim chain As New List(Of Type)
        If source.IsInterface Then
            chain.Add(source)
            chain.AddRange(source.GetInterfaces)
        Else
            Dim b As Type = source
            While b IsNot Nothing AndAlso b IsNot GetType(Object)
                chain.Add(b)
                b = b.BaseType
            End While
        End If
        ' A property that hides another is the one kept (most derived first), at the place of the
        ' hidden one; base class properties come before those of derived classes.
        Dim winners As New Dictionary(Of String, PropertyInfo)(StringComparer.OrdinalIgnoreCase)
        For Each c In chain
            For Each p In c.GetProperties(BindingFlags.Public Or BindingFlags.Instance Or BindingFlags.DeclaredOnly)
                If Not winners.ContainsKey(p.Name) Then winners.Add(p.Name, p)
            Next
        Next
        If Not source.IsInterface Then chain.Reverse()
        For Each c In chain
            ' Properties of framework base classes (Count, Capacity...) are not the object's data.
            If c.Namespace IsNot Nothing AndAlso (c.Namespace = "System" OrElse c.Namespace.StartsWith("System.") OrElse c.Namespace.StartsWith("Microsoft.")) Then Continue For
            For Each p In c.GetProperties(BindingFlags.Public Or BindingFlags.Instance Or BindingFlags.DeclaredOnly)
                If seen.Contains(p.Name) Then Continue For
                seen.Add(p.Name)
                Dim winner = winners(p.Name)
                If IsWritableProperty(winner) Then all.Add(winner)
            Next
        Next
        Dim declared = all.Select(Function(p, i) New With {.p = p, .i = i})
        Return declared.OrderBy(Function(x) If(x.p.GetCustomAttribute(Of SerializationOrderAttribute)?.Order, Integer.MaxValue)).
                        ThenBy(Function(x) CInt(PriorityOf(x.p))).
                        ThenBy(Function(x) x.i).
                        Select(Function(x) x.p).ToArray
    End Function

    Private Function IsWritableProperty(p As PropertyInfo) As Boolean
        If p.GetIndexParameters.Length <> 0 Then Return False
        If p.GetGetMethod Is Nothing Then Return False
        If p.IsDefined(GetType(NoSerialize), True) OrElse p.IsDefined(GetType(ParentAttribute), True) Then Return False
        If p.GetSetMethod Is Nothing Then Return False
        Return SdlSerializer.IsSerializableType(p.PropertyType)
    End Function

    ''' <summary>
    ''' The SerializationPriority of the property, else that of its type (or item type), else Default.
    ''' </summary>
    Private Function PriorityOf(p As PropertyInfo) As SerializationPriorities
        Dim att = p.GetCustomAttribute(Of SerializationPriorityAttribute)
        If att IsNot Nothing Then Return att.Priority
        Dim t As Type = If(SdlSerializer.ItemTypeOf(p.PropertyType), p.PropertyType)
        Dim b As Type = t
        While b IsNot Nothing
            att = b.GetCustomAttributes(GetType(SerializationPriorityAttribute), False).OfType(Of SerializationPriorityAttribute).FirstOrDefault
            If att IsNot Nothing Then Return att.Priority
            b = b.BaseType
        End While
        For Each i In t.GetInterfaces
            att = i.GetCustomAttributes(GetType(SerializationPriorityAttribute), False).OfType(Of SerializationPriorityAttribute).FirstOrDefault
            If att IsNot Nothing Then Return att.Priority
        Next
        Return SerializationPriorities.Default
    End Function

End Module
End Namespace
