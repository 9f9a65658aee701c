Imports System.Globalization
Imports System.IO
Imports System.Reflection
Imports System.Security.Cryptography
Imports System.Text
Imports ValmeZo

Namespace Global.Sydadex.Sql
''' <summary>
''' The SDL text format. An object is written as the keyword of its class (its SDL attribute), an
''' optional content value (the Content property, or ICustomSerialize.SerializeAs) and its
''' properties as clauses, each the property name in capitals, word by word, then its value:
''' <code>
''' BULK DBASE
'''     DIRECTORY 'C:\datos'
'''     TARGET SCHEMA 'dbase'
'''     EXCLUDE TABLES ('Clientes', 'Facturas')
'''     CLEAN MODE Drop
''' </code>
''' Values: 'text' (quotes doubled), numbers in invariant form, TRUE, FALSE, NULL, enum names,
''' 0x hexadecimal bytes, ENCRYPTED 'base64' for encrypted properties, (item, item) for lists,
''' (key = value, ...) for dictionaries, and nested objects as KEYWORD [content] (clauses).
''' Line breaks and indentation carry no meaning, so one-line text reads the same.
''' Reading goes by the expected type: a keyword picks, among the classes and interfaces of the
''' loaded assemblies, the one assignable to it (former keywords given by ObsoleteName too).
''' Actions written by hand in scripts are read too: a value right after the keyword goes to the
''' main property (the file or location, else the first text), one word may stand for the property
''' it starts or ends (CLEAN, PREFIX), and INTO database[schema] fills the target:
''' BULK DATASET 'D:\datos_origen.ds' INTO BDORIGEN[staging] CLEAN DROP PREFIX 'Q'.
''' </summary>
Public NotInheritable Class SdlSerializer

    Private Sub New()
    End Sub

#Region " Types "

    Private Shared ReadOnly ScalarTypes As Type() = {GetType(String), GetType(Char), GetType(Boolean), GetType(Byte), GetType(SByte),
        GetType(Short), GetType(UShort), GetType(Integer), GetType(UInteger), GetType(Long), GetType(ULong), GetType(Single),
        GetType(Double), GetType(Decimal), GetType(Date), GetType(DateTimeOffset), GetType(TimeSpan), GetType(Guid),
        GetType(System.Version), GetType(Uri), GetType(FileInfo), GetType(DirectoryInfo), GetType(FileSystemInfo), GetType(CultureInfo), GetType(Byte()),
        GetType(DBNull), GetType(ValmeZo.PathString), GetType(XDocument)}

    Private Shared Function IsScalar(t As Type) As Boolean
        t = If(Nullable.GetUnderlyingType(t), t)
        Return t.IsEnum OrElse ScalarTypes.Contains(t) OrElse GetType(Type).IsAssignableFrom(t)
    End Function

    ''' <summary>
    ''' The item type of a list or array (not of a string or dictionary); Nothing for other types.
    ''' </summary>
    Public Shared Function ItemTypeOf(t As Type) As Type
        If t Is Nothing OrElse t Is GetType(String) OrElse IsScalar(t) Then Return Nothing
        If t.IsArray Then Return t.GetElementType
        If DictionaryTypesOf(t) IsNot Nothing Then Return Nothing
        Dim e As Type = If(t.IsGenericType AndAlso t.GetGenericTypeDefinition Is GetType(IEnumerable(Of )), t,
                           t.GetInterfaces.FirstOrDefault(Function(i) i.IsGenericType AndAlso i.GetGenericTypeDefinition Is GetType(IEnumerable(Of ))))
        If e IsNot Nothing Then Return e.GetGenericArguments()(0)
        If GetType(IEnumerable).IsAssignableFrom(t) AndAlso (t.IsInterface OrElse GetType(IList).IsAssignableFrom(t)) Then Return GetType(Object)
        Return Nothing
    End Function

    ''' <summary>
    ''' Key and value types of a dictionary type; Nothing for other types.
    ''' </summary>
    Private Shared Function DictionaryTypesOf(t As Type) As Type()
        If t Is Nothing Then Return Nothing
        Dim d As Type = If(t.IsGenericType AndAlso t.GetGenericTypeDefinition Is GetType(IDictionary(Of ,)), t,
                           t.GetInterfaces.FirstOrDefault(Function(i) i.IsGenericType AndAlso i.GetGenericTypeDefinition Is GetType(IDictionary(Of ,))))
        If d IsNot Nothing Then Return d.GetGenericArguments
        If GetType(IDictionary).IsAssignableFrom(t) Then Return {GetType(Object), GetType(Object)}
        Return Nothing
    End Function

    ''' <summary>
    ''' A list class whose object, held by its owner, the reader can fill in place.
    ''' </summary>
    Private Shared Function IsFillableList(t As Type) As Boolean
        If t.IsArray Then Return False
        Return GetType(IList).IsAssignableFrom(t) OrElse DictionaryTypesOf(t) IsNot Nothing OrElse
            t.GetInterfaces.Any(Function(i) i.IsGenericType AndAlso i.GetGenericTypeDefinition Is GetType(ICollection(Of )))
    End Function

    ''' <summary>
    ''' Whether values of the type can be written: scalars, SDL classes and interfaces, types with a
    ''' serializer, lists and dictionaries of those, Object, plain classes of the product with a
    ''' parameterless constructor, and interfaces or abstract classes with such an implementation.
    ''' </summary>
    Public Shared Function IsSerializableType(t As Type) As Boolean
        If t Is Nothing Then Return False
        Return SerializableTypes.GetOrAdd(t, Function(x) ComputeSerializable(x, 0))
    End Function

    Private Shared ReadOnly SerializableTypes As New Concurrent.ConcurrentDictionary(Of Type, Boolean)

    Private Shared Function ComputeSerializable(t As Type, depth As Integer) As Boolean
        If depth > 4 Then Return False
        t = If(Nullable.GetUnderlyingType(t), t)
        If t Is GetType(Object) OrElse IsScalar(t) Then Return True
        If t.IsPointer OrElse t.IsByRef OrElse t.ContainsGenericParameters Then Return False
        If GetType([Delegate]).IsAssignableFrom(t) Then Return False
        If t.SerializationType IsNot Nothing Then Return True
        If SerializerTypesFor(t).Any Then Return True
        If GetType(ICustomSerialize).IsAssignableFrom(t) OrElse GetType(ISydadexSql).IsAssignableFrom(t) Then Return True
        Dim dic = DictionaryTypesOf(t)
        If dic IsNot Nothing Then Return ComputeSerializable(dic(0), depth + 1) AndAlso ComputeSerializable(dic(1), depth + 1)
        Dim item = ItemTypeOf(t)
        If item IsNot Nothing Then Return ComputeSerializable(item, depth + 1)
        If IsFrameworkType(t) Then Return False
        If t.IsInterface OrElse t.IsAbstract Then Return ConcreteClasses(t).Any(Function(c) c.SerializationType IsNot Nothing OrElse HasDefaultConstructor(c))
        Return (t.IsClass OrElse t.IsValueType) AndAlso HasDefaultConstructor(t)
    End Function

    Private Shared Function IsFrameworkType(t As Type) As Boolean
        Dim ns As String = If(t.Namespace, String.Empty)
        Return ns = "System" OrElse ns.StartsWith("System.") OrElse ns.StartsWith("Microsoft.")
    End Function

    Private Shared Function HasDefaultConstructor(t As Type) As Boolean
        If t.IsValueType Then Return True
        If t.IsAbstract OrElse t.IsInterface Then Return False
        Return t.GetConstructor(BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.Instance, Nothing, Type.EmptyTypes, Nothing) IsNot Nothing
    End Function

    Private Shared _AssemblyCount As Integer = -1
    Private Shared _AllTypes As Type() = Array.Empty(Of Type)()
    Private Shared _Keywords As Dictionary(Of String, List(Of Type))
    Private Shared _Serializers As List(Of Type)
    Private Shared ReadOnly RegistryLock As New Object

    ''' <summary>
    ''' The types of the product's assemblies (CurrentDomain.ProductAssemblies), gathered again when
    ''' an assembly has been loaded since.
    ''' </summary>
    Private Shared Sub Refresh()
        If AppDomain.CurrentDomain.GetAssemblies.Length = _AssemblyCount Then Return
        SyncLock RegistryLock
            Dim products = CurrentDomain.ProductAssemblies.ToArray
            Dim count As Integer = AppDomain.CurrentDomain.GetAssemblies.Length
            If count = _AssemblyCount Then Return
            Dim types As New List(Of Type)
            For Each a In products
                Try
                    types.AddRange(a.GetTypes)
                Catch ex As ReflectionTypeLoadException
                    types.AddRange(ex.Types.Where(Function(x) x IsNot Nothing))
                End Try
            Next
            Dim keywords As New Dictionary(Of String, List(Of Type))(StringComparer.OrdinalIgnoreCase)
            Dim serializers As New List(Of Type)
            For Each t In types
                Dim att = t.SdlAttribute
                If att IsNot Nothing Then
                    AddKeyword(keywords, att.Name, t)
                    For Each old In t.GetCustomAttributes(GetType(ObsoleteNameAttribute), False).OfType(Of ObsoleteNameAttribute)
                        AddKeyword(keywords, old.Name, t)
                    Next
                End If
                If Not t.IsAbstract AndAlso CustomSerializerItemType(t) IsNot Nothing Then serializers.Add(t)
            Next
            _AllTypes = types.ToArray
            _Keywords = keywords
            _Serializers = serializers
            SerializableTypes.Clear()
            ConcreteCache.Clear()
            _AssemblyCount = count
        End SyncLock
    End Sub

    Private Shared Sub AddKeyword(keywords As Dictionary(Of String, List(Of Type)), keyword As String, t As Type)
        Dim k As String = NormalizeKeyword(keyword)
        If k.Length = 0 Then Return
        Dim list As List(Of Type) = Nothing
        If Not keywords.TryGetValue(k, list) Then
            list = New List(Of Type)
            keywords.Add(k, list)
        End If
        If Not list.Contains(t) Then list.Add(t)
    End Sub

    Private Shared Function NormalizeKeyword(keyword As String) As String
        Return String.Join(" ", If(keyword, String.Empty).Split({" "c, ControlChars.Tab}, StringSplitOptions.RemoveEmptyEntries)).ToUpperInvariant
    End Function

    ''' <summary>
    ''' T of a class deriving from CustomSerializer(Of T) (Serializer(Of T) included).
    ''' </summary>
    Private Shared Function CustomSerializerItemType(t As Type) As Type
        Dim b As Type = t.BaseType
        While b IsNot Nothing
            If b.IsGenericType AndAlso b.GetGenericTypeDefinition Is GetType(CustomSerializer(Of )) Then Return b.GetGenericArguments()(0)
            b = b.BaseType
        End While
        Return Nothing
    End Function

    Private Shared Function ConverterItemType(t As Type) As Type
        Return t.GetInterfaces.Where(Function(i) i.IsGenericType AndAlso i.GetGenericTypeDefinition Is GetType(ITypeConverter(Of ))).Select(Function(i) i.GetGenericArguments()(0)).FirstOrDefault
    End Function

    ''' <summary>
    ''' Serializer classes whose item type is exactly t.
    ''' </summary>
    Private Shared Function SerializerTypesFor(t As Type) As IEnumerable(Of Type)
        Refresh()
        Return _Serializers.Where(Function(s) CustomSerializerItemType(s) Is t)
    End Function

    ''' <summary>
    ''' The non abstract classes of the loaded assemblies that are, derive from or implement t.
    ''' </summary>
    Friend Shared Function ConcreteClasses(t As Type) As IEnumerable(Of Type)
        Refresh()
        If t.IsClass AndAlso Not t.IsAbstract Then Return {t}
        Return ConcreteCache.GetOrAdd(t, AddressOf FindConcreteClasses)
    End Function

    Private Shared ReadOnly ConcreteCache As New Concurrent.ConcurrentDictionary(Of Type, Type())

    Private Shared Function FindConcreteClasses(t As Type) As Type()
        Dim found = _AllTypes.Where(Function(c) c.IsClass AndAlso Not c.IsAbstract AndAlso Not c.ContainsGenericParameters AndAlso t.IsAssignableFrom(c) AndAlso
                                   CustomSerializerItemType(c) Is Nothing AndAlso Not c.Name.Contains("AnonymousType")).ToList
        ' For a constructed generic type (IExpression(Of String)), the generic classes that give it
        ' when closed with the same arguments.
        If t.IsGenericType AndAlso Not t.ContainsGenericParameters Then
            Dim args = t.GetGenericArguments
            For Each c In _AllTypes.Where(Function(x) x.IsClass AndAlso Not x.IsAbstract AndAlso x.IsGenericTypeDefinition AndAlso x.GetGenericArguments.Length = args.Length)
                Try
                    Dim closed = c.MakeGenericType(args)
                    If t.IsAssignableFrom(closed) Then found.Add(closed)
                Catch ex As ArgumentException
                    ' The arguments do not meet the constraints of that class.
                End Try
            Next
        End If
        Return found.ToArray
    End Function

    Private Shared Function IsObsolete(t As Type) As Boolean
        Return t.IsDefined(GetType(ObsoleteAttribute), False)
    End Function

#End Region

#Region " Writing "

    Private Const OneLineWidth As Integer = 100

    ''' <summary>
    ''' The SDL text of an object; declaredType is the type the reader will be given (the keyword
    ''' is always written when the class has one).
    ''' </summary>
    Public Shared Function Serialize(obj As Object, declaredType As Type, Optional mode As SerializationModes = SerializationModes.Default) As String
        Dim w As New Writer With {.Mode = mode}
        Dim text As String = w.Write(obj, If(declaredType, GetType(Object)), 0, True, True)
        If mode.HasFlag(SerializationModes.OneLine) Then text = OneLine(text)
        Return text
    End Function

    ''' <summary>
    ''' The text of a value; with useCustom False, a CustomSerializer of its own type is not used
    ''' (the default Serialize of such a serializer calls this). Its clauses are enclosed, as the
    ''' text stands where a value goes.
    ''' </summary>
    Public Shared Function SerializeValue(value As Object, declaredType As Type, useCustom As Boolean) As String
        Dim w As New Writer
        Return w.Write(value, If(declaredType, GetType(Object)), 0, useCustom, False)
    End Function

    Private Shared Function OneLine(text As String) As String
        Dim tokens = New Tokenizer(text).Tokens
        Dim sb As New StringBuilder
        Dim previous As Token = Nothing
        For Each tk In tokens.Where(Function(x) x.Kind <> TokenKind.End)
            If previous IsNot Nothing AndAlso Not (tk.Kind = TokenKind.Symbol AndAlso (tk.Text = ")" OrElse tk.Text = ",")) AndAlso
               Not (previous.Kind = TokenKind.Symbol AndAlso previous.Text = "(") Then sb.Append(" "c)
            sb.Append(tk.Source)
            previous = tk
        Next
        Return sb.ToString
    End Function

    Friend Shared Function Quote(text As String) As String
        Return "'" & text.Replace("'", "''") & "'"
    End Function

    Private Shared Function IsPlainWord(text As String) As Boolean
        If String.IsNullOrEmpty(text) Then Return False
        If Not (Char.IsLetter(text(0)) OrElse text(0) = "_"c) Then Return False
        Return text.All(Function(c) Char.IsLetterOrDigit(c) OrElse c = "_"c)
    End Function

    ''' <summary>
    ''' "TargetSchema" gives "TARGET SCHEMA", "IsXMLFile" gives "IS XML FILE".
    ''' </summary>
    Friend Shared Function ClauseName(propertyName As String) As String
        Dim sb As New StringBuilder
        For i As Integer = 0 To propertyName.Length - 1
            Dim c As Char = propertyName(i)
            If i > 0 AndAlso c <> "_"c AndAlso propertyName(i - 1) <> "_"c Then
                Dim prev As Char = propertyName(i - 1)
                Dim nextIsLower As Boolean = i + 1 < propertyName.Length AndAlso Char.IsLower(propertyName(i + 1))
                If Char.IsUpper(c) AndAlso (Char.IsLower(prev) OrElse Char.IsDigit(prev) OrElse (Char.IsUpper(prev) AndAlso nextIsLower)) Then
                    sb.Append(" "c)
                End If
            End If
            If c = "_"c Then
                sb.Append(" "c)
            Else
                sb.Append(Char.ToUpperInvariant(c))
            End If
        Next
        Return NormalizeKeyword(sb.ToString)
    End Function

    Private Shared Function ScalarText(value As Object) As String
        If value Is Nothing OrElse TypeOf value Is DBNull Then Return "NULL"
        Select Case True
            Case TypeOf value Is String
                Return Quote(CStr(value))
            Case TypeOf value Is Char
                Return Quote(CStr(value))
            Case TypeOf value Is Boolean
                Return If(CBool(value), "TRUE", "FALSE")
            Case TypeOf value Is [Enum]
                Dim name As String = value.ToString
                If IsPlainWord(name) Then Return name
                Return Quote(name)
            Case TypeOf value Is Date
                Dim d As Date = CDate(value)
                Return Quote(d.ToString(If(d.Kind = DateTimeKind.Utc, "yyyy-MM-ddTHH:mm:ss.FFFFFFFK", "yyyy-MM-ddTHH:mm:ss.FFFFFFF"), CultureInfo.InvariantCulture))
            Case TypeOf value Is DateTimeOffset
                Return Quote(DirectCast(value, DateTimeOffset).ToString("o", CultureInfo.InvariantCulture))
            Case TypeOf value Is TimeSpan
                Return Quote(DirectCast(value, TimeSpan).ToString("c", CultureInfo.InvariantCulture))
            Case TypeOf value Is Double
                Dim d As Double = DirectCast(value, Double)
                If Double.IsFinite(d) Then Return d.ToString("R", CultureInfo.InvariantCulture)
                Return Quote(d.ToString(CultureInfo.InvariantCulture))
            Case TypeOf value Is Single
                Dim f As Single = DirectCast(value, Single)
                If Single.IsFinite(f) Then Return f.ToString("R", CultureInfo.InvariantCulture)
                Return Quote(f.ToString(CultureInfo.InvariantCulture))
            Case TypeOf value Is Byte()
                Return "0x" & Convert.ToHexString(DirectCast(value, Byte()))
            Case TypeOf value Is FileSystemInfo
                Return Quote(DirectCast(value, FileSystemInfo).FullName)
            Case TypeOf value Is Uri
                Return Quote(DirectCast(value, Uri).OriginalString)
            Case TypeOf value Is CultureInfo
                Return Quote(DirectCast(value, CultureInfo).Name)
            Case TypeOf value Is Type
                Return Quote(DirectCast(value, Type).AssemblyQualifiedName)
            Case TypeOf value Is IFormattable AndAlso value.GetType.IsPrimitive OrElse TypeOf value Is Decimal
                Return DirectCast(value, IFormattable).ToString(Nothing, CultureInfo.InvariantCulture)
            Case Else
                Return Quote(value.ToString)
        End Select
    End Function

    ''' <summary>
    ''' One serialization: the objects being written (to stop on a cycle) and the mode.
    ''' </summary>
    Private NotInheritable Class Writer
        Public Mode As SerializationModes
        Private ReadOnly Path As New HashSet(Of Object)(ReferenceEqualityComparer.Instance)

        Public Function Write(value As Object, declaredType As Type, indent As Integer, useCustom As Boolean, topLevel As Boolean) As String
            If value Is Nothing OrElse TypeOf value Is DBNull Then Return "NULL"
            Dim t As Type = value.GetType

            If useCustom Then
                Dim custom As String = Nothing
                If TryCustom(value, t, custom) Then Return custom
            End If

            If IsScalar(t) Then Return ScalarText(value)
            If TypeOf value Is ISydadexSql AndAlso t.SerializationType Is Nothing Then
                Return Quote(DirectCast(value, ISydadexSql).SydadexSql)
            End If

            ' A reference back to an object being written is left out.
            If Path.Contains(value) Then Return Nothing
            Path.Add(value)
            Try
                If DictionaryTypesOf(t) IsNot Nothing AndAlso TypeOf value Is IEnumerable AndAlso t.SerializationType Is Nothing Then Return WriteDictionary(value, t, indent)
                If TypeOf value Is IEnumerable AndAlso ItemTypeOf(t) IsNot Nothing AndAlso t.SerializationType Is Nothing Then Return WriteList(CType(value, IEnumerable), ItemTypeOf(declaredType), indent)
                Return WriteObject(value, t, indent, topLevel)
            Finally
                Path.Remove(value)
            End Try
        End Function

        ''' <summary>
        ''' A value written by a serializer of its type (the exact type; non obsolete, and only when
        ''' its Serialize works): Serializer(Of T) gives its own SDL, CustomSerializer(Of T) its text.
        ''' </summary>
        Private Function TryCustom(value As Object, t As Type, ByRef text As String) As Boolean
            For Each s In SerializerTypesFor(t).Where(Function(x) Not IsObsolete(x))
                Dim ctor = s.GetConstructors.FirstOrDefault(Function(c) c.GetParameters.Length = 1 AndAlso c.GetParameters(0).ParameterType.IsAssignableFrom(t))
                If ctor Is Nothing Then Continue For
                Try
                    Dim serializer = ctor.Invoke({value})
                    text = CStr(s.GetMethod("Serialize", Type.EmptyTypes).Invoke(serializer, Nothing))
                    If text Is Nothing Then text = String.Empty
                    Return True
                Catch ex As TargetInvocationException When TypeOf ex.InnerException Is NotImplementedException
                    Continue For
                End Try
            Next
            Return False
        End Function

        Private Function WriteList(items As IEnumerable, itemType As Type, indent As Integer) As String
            Dim parts As New List(Of String)
            For Each item In items
                parts.Add(If(Write(item, If(itemType, GetType(Object)), indent + 1, True, False), "NULL"))
            Next
            Return Enclose(parts, indent)
        End Function

        Private Function WriteDictionary(value As Object, t As Type, indent As Integer) As String
            Dim types = DictionaryTypesOf(t)
            Dim parts As New List(Of String)
            For Each entry In CType(value, IEnumerable)
                Dim key As Object, item As Object
                If TypeOf entry Is DictionaryEntry Then
                    key = DirectCast(entry, DictionaryEntry).Key
                    item = DirectCast(entry, DictionaryEntry).Value
                Else
                    Dim et = entry.GetType
                    key = et.GetProperty("Key").GetValue(entry)
                    item = et.GetProperty("Value").GetValue(entry)
                End If
                parts.Add(Write(key, types(0), indent + 1, True, False) & " = " & If(Write(item, types(1), indent + 1, True, False), "NULL"))
            Next
            Return Enclose(parts, indent)
        End Function

        Private Shared Function Enclose(parts As List(Of String), indent As Integer) As String
            If parts.Count = 0 Then Return "()"
            Dim oneLine As String = "(" & String.Join(", ", parts) & ")"
            If oneLine.Length <= OneLineWidth AndAlso Not oneLine.Contains(vbLf) Then Return oneLine
            Dim tabs As New String(ControlChars.Tab, indent + 1)
            Return "(" & vbCrLf & String.Join("," & vbCrLf, parts.Select(Function(p) tabs & p)) & vbCrLf & New String(ControlChars.Tab, indent) & ")"
        End Function

        Private Function WriteObject(value As Object, t As Type, indent As Integer, topLevel As Boolean) As String
            Dim st As Type = t.SerializationType
            Dim att As SDLAttribute = st?.SdlAttribute
            Dim classMode As SerializationModes = If(att?.Mode, SerializationModes.Default)
            Dim head As String = If(att Is Nothing, String.Empty, NormalizeKeyword(att.Name))

            ' Written as another value after the keyword.
            If TypeOf value Is ICustomSerialize Then
                Dim other = DirectCast(value, ICustomSerialize).SerializeAs
                Return Join(head, If(Write(other, GetType(Object), indent, True, False), "NULL"))
            End If

            Dim props = t.GetSerializableProperties.ToList
            Dim content As PropertyInfo = props.FirstOrDefault(Function(p) p.IsDefined(GetType(ContentAttribute), True))
            If content Is Nothing AndAlso classMode.HasFlag(SerializationModes.Text) AndAlso props.Count = 1 Then content = props(0)
            Dim prototype As Object = SdlSerializer.Prototype(t)

            Dim clauses As New List(Of String)
            Dim contentText As String = Nothing
            For Each p In props
                Dim v As Object
                Try
                    v = p.GetValue(value)
                Catch ex As TargetInvocationException
                    Continue For
                End Try
                If p Is content Then
                    If v IsNot Nothing Then contentText = WriteProperty(p, v, t, indent)
                    Continue For
                End If
                If Not MustWrite(p, v, t, classMode, prototype) Then Continue For
                Dim text As String = WriteProperty(p, v, t, If(topLevel AndAlso head.Length = 0, indent, indent + 1))
                If text Is Nothing OrElse text.Length = 0 Then Continue For
                clauses.Add(ClauseName(p.Name) & " " & text)
            Next

            Dim start As String = Join(head, contentText)
            If clauses.Count = 0 Then
                If start.Length = 0 Then Return "()"
                Return start
            End If
            Dim flat As String = String.Join(" ", clauses)
            Dim fits As Boolean = Not flat.Contains(vbLf) AndAlso (start.Length + flat.Length) <= OneLineWidth AndAlso
                                  Not props.Any(Function(p) p.IsDefined(GetType(DontSerializeInOneLineAttribute), True))
            If topLevel AndAlso start.Length = 0 Then Return String.Join(vbCrLf, clauses)
            If topLevel Then
                If fits Then Return start & " " & flat
                Dim tabs As New String(ControlChars.Tab, indent + 1)
                Return start & vbCrLf & String.Join(vbCrLf, clauses.Select(Function(c) tabs & c))
            End If
            If fits Then Return Join(start, "(" & flat & ")")
            Dim inner As New String(ControlChars.Tab, indent + 1)
            Return Join(start, "(" & vbCrLf & String.Join(vbCrLf, clauses.Select(Function(c) inner & c)) & vbCrLf & New String(ControlChars.Tab, indent) & ")")
        End Function

        Private Shared Function Join(a As String, b As String) As String
            If String.IsNullOrEmpty(a) Then Return If(b, String.Empty)
            If String.IsNullOrEmpty(b) Then Return a
            Return a & " " & b
        End Function

        Private Function WriteProperty(p As PropertyInfo, v As Object, owner As Type, indent As Integer) As String
            Dim text As String
            If v IsNot Nothing AndAlso p.IsDefined(GetType(SerializeAsStringAttribute), True) Then
                text = Quote(If(TryCast(v, FileSystemInfo)?.FullName, v.ToString))
            Else
                text = Write(v, p.PropertyType, indent, True, False)
            End If
            If text Is Nothing Then Return Nothing
            If v IsNot Nothing AndAlso IsEncrypted(p, owner) Then text = "ENCRYPTED " & Quote(Encrypt(OneLine(text)))
            Return text
        End Function

        ''' <summary>
        ''' Nothing is written only where a new object would not hold Nothing (as NULL); defaults
        ''' and empties are left out where the attributes (or Economy) say so.
        ''' </summary>
        Private Function MustWrite(p As PropertyInfo, v As Object, owner As Type, classMode As SerializationModes, prototype As Object) As Boolean
            If v Is Nothing Then
                ' The reader would give the default value to a property left out.
                If p.GetCustomAttribute(Of DefaultValueAttribute)(True)?.Value IsNot Nothing Then Return True
                If prototype Is Nothing Then Return False
                Try
                    Return p.GetValue(prototype) IsNot Nothing AndAlso p.GetSetMethod IsNot Nothing
                Catch ex As Exception
                    Return False
                End Try
            End If
            Dim economy As Boolean = classMode.HasFlag(SerializationModes.Economy) OrElse Mode.HasFlag(SerializationModes.Economy)
            Dim defaultAtt = p.GetCustomAttribute(Of DefaultValueAttribute)(True)
            If economy OrElse HasOwnerAttribute(Of DontSerializeDefaultValueAttribute)(p, owner) Then
                Dim def As Object = If(defaultAtt IsNot Nothing, defaultAtt.Value, If(p.PropertyType.IsValueType, Activator.CreateInstance(p.PropertyType), Nothing))
                If SameValue(v, def) Then
                    ' Left out only when the reader will give it back.
                    If defaultAtt IsNot Nothing OrElse prototype Is Nothing OrElse SameValue(SafeGet(p, prototype), def) Then Return False
                End If
            End If
            If economy OrElse HasOwnerAttribute(Of DontSerializeEmptyAttribute)(p, owner) Then
                If IsEmpty(v) AndAlso (prototype Is Nothing OrElse IsEmpty(SafeGet(p, prototype))) Then Return False
            End If
            ' A plain value that a new object holds anyway, or an empty list where a new object has an
            ' empty one, is not worth a clause: the reader starts from a new object.
            If prototype IsNot Nothing AndAlso defaultAtt Is Nothing Then
                Dim fresh = SafeGet(p, prototype)
                If IsScalar(v.GetType) AndAlso SameValue(fresh, v) Then Return False
                If TypeOf v Is IEnumerable AndAlso Not TypeOf v Is String AndAlso IsEmpty(v) AndAlso fresh IsNot Nothing AndAlso IsEmpty(fresh) Then Return False
            End If
            Return True
        End Function

        Private Shared Function SafeGet(p As PropertyInfo, obj As Object) As Object
            Try
                Return p.GetValue(obj)
            Catch ex As Exception
                Return Nothing
            End Try
        End Function

    End Class

    ''' <summary>
    ''' Whether the value of the property is worth writing: not Nothing, and not the default or an
    ''' empty value where DontSerializeDefaultValue or DontSerializeEmpty (on the property or its
    ''' type) leave those out.
    ''' </summary>
    Public Shared Function MustSerializeValue(p As PropertyInfo, value As Object) As Boolean
        If value Is Nothing Then Return False
        Dim owner As Type = If(p.ReflectedType, p.DeclaringType)
        If HasOwnerAttribute(Of DontSerializeDefaultValueAttribute)(p, owner) Then
            Dim defaultAtt = p.GetCustomAttribute(Of DefaultValueAttribute)(True)
            Dim def As Object = If(defaultAtt IsNot Nothing, defaultAtt.Value, If(p.PropertyType.IsValueType, Activator.CreateInstance(p.PropertyType), Nothing))
            If SameValue(value, def) Then Return False
        End If
        If HasOwnerAttribute(Of DontSerializeEmptyAttribute)(p, owner) AndAlso IsEmpty(value) Then Return False
        Return True
    End Function

    Private Shared Function IsEmpty(v As Object) As Boolean
        If v Is Nothing Then Return True
        If TypeOf v Is String Then Return CStr(v).Length = 0
        If TypeOf v Is IEnumerable Then Return Not DirectCast(v, IEnumerable).GetEnumerator.MoveNext
        Return False
    End Function

    Private Shared Function SameValue(a As Object, b As Object) As Boolean
        If a Is Nothing OrElse b Is Nothing Then Return a Is Nothing AndAlso b Is Nothing
        If a.Equals(b) Then Return True
        If a.GetType.IsEnum AndAlso IsNumber(b) Then Return Convert.ToInt64(a) = Convert.ToInt64(b)
        If IsNumber(a) AndAlso IsNumber(b) Then Return Convert.ToDecimal(a, CultureInfo.InvariantCulture) = Convert.ToDecimal(b, CultureInfo.InvariantCulture)
        Return False
    End Function

    Private Shared Function IsNumber(v As Object) As Boolean
        Return v IsNot Nothing AndAlso (v.GetType.IsPrimitive AndAlso Not TypeOf v Is Boolean AndAlso Not TypeOf v Is Char OrElse TypeOf v Is Decimal)
    End Function

    Private Shared Function HasOwnerAttribute(Of A As Attribute)(p As PropertyInfo, owner As Type) As Boolean
        If p.IsDefined(GetType(A), True) Then Return True
        If p.DeclaringType IsNot Nothing AndAlso p.DeclaringType.IsDefined(GetType(A), True) Then Return True
        Dim st = owner.SerializationType
        Return st IsNot Nothing AndAlso st.IsDefined(GetType(A), True)
    End Function

    Private Shared Function IsEncrypted(p As PropertyInfo, owner As Type) As Boolean
        Return HasOwnerAttribute(Of SerializeEncryptedAttrribute)(p, owner)
    End Function

    Private Shared ReadOnly Prototypes As New Concurrent.ConcurrentDictionary(Of Type, Object)

    ''' <summary>
    ''' A new object of the type (Nothing when it cannot be built without arguments), kept to know
    ''' what the reader starts from.
    ''' </summary>
    Private Shared Function Prototype(t As Type) As Object
        Return Prototypes.GetOrAdd(t, Function(x)
                                          Try
                                              If Not HasDefaultConstructor(x) Then Return Nothing
                                              Return Activator.CreateInstance(x, True)
                                          Catch ex As Exception
                                              Return Nothing
                                          End Try
                                      End Function)
    End Function

#End Region

#Region " Encryption "

    ' The key of the format itself: it keeps values out of plain sight in the files.
    Private Shared ReadOnly FormatKey As Byte() = SHA256.HashData(Encoding.UTF8.GetBytes("Sydadex SDL serialized value"))

    Friend Shared Function Encrypt(text As String) As String
        Dim plain = Encoding.UTF8.GetBytes(text)
        ' The IV comes from the text, so that the same value is always written the same way.
        Dim iv = HMACSHA256.HashData(FormatKey, plain).Take(16).ToArray
        Using aes As Aes = Aes.Create
            aes.Key = FormatKey
            Dim cipher = aes.EncryptCbc(plain, iv)
            Return Convert.ToBase64String(iv.Concat(cipher).ToArray)
        End Using
    End Function

    Friend Shared Function Decrypt(text As String) As String
        Dim all = Convert.FromBase64String(text)
        Using aes As Aes = Aes.Create
            aes.Key = FormatKey
            Dim iv = all.Take(16).ToArray
            Return Encoding.UTF8.GetString(aes.DecryptCbc(all.Skip(16).ToArray, iv))
        End Using
    End Function

#End Region

#Region " Tokens "

    Friend Enum TokenKind
        Word
        Text
        Number
        Hex
        Symbol
        [End]
    End Enum

    Friend NotInheritable Class Token
        Public Kind As TokenKind
        ''' <summary>The value: the unquoted text, the word, the number or the symbol.</summary>
        Public Text As String
        ''' <summary>The token as written.</summary>
        Public Source As String
        Public Line As Integer
    End Class

    Friend NotInheritable Class Tokenizer
        Public ReadOnly Tokens As New List(Of Token)

        Public Sub New(text As String)
            Dim i As Integer = 0
            Dim line As Integer = 1
            Dim n As Integer = text.Length
            While i < n
                Dim c As Char = text(i)
                If c = vbLf Then line += 1
                If Char.IsWhiteSpace(c) OrElse c = ChrW(&HFEFF) Then
                    i += 1
                    Continue While
                End If
                Dim start As Integer = i
                If c = "-"c AndAlso i + 1 < n AndAlso text(i + 1) = "-"c Then
                    ' A comment runs to the end of the line.
                    While i < n AndAlso text(i) <> vbLf
                        i += 1
                    End While
                    Continue While
                End If
                If c = "'"c OrElse ((c = "N"c OrElse c = "n"c) AndAlso i + 1 < n AndAlso text(i + 1) = "'"c) Then
                    If c <> "'"c Then i += 1
                    i += 1
                    Dim sb As New StringBuilder
                    Dim closed As Boolean = False
                    Dim startLine As Integer = line
                    While i < n
                        If text(i) = "'"c Then
                            If i + 1 < n AndAlso text(i + 1) = "'"c Then
                                sb.Append("'"c)
                                i += 2
                                Continue While
                            End If
                            closed = True
                            i += 1
                            Exit While
                        End If
                        If text(i) = vbLf Then line += 1
                        sb.Append(text(i))
                        i += 1
                    End While
                    If Not closed Then Throw New SyntaxErrorException($"SDL: unterminated text at line {startLine}.")
                    Tokens.Add(New Token With {.Kind = TokenKind.Text, .Text = sb.ToString, .Source = text.Substring(start, i - start), .Line = startLine})
                    Continue While
                End If
                If c = "0"c AndAlso i + 1 < n AndAlso (text(i + 1) = "x"c OrElse text(i + 1) = "X"c) Then
                    i += 2
                    While i < n AndAlso Uri.IsHexDigit(text(i))
                        i += 1
                    End While
                    Tokens.Add(New Token With {.Kind = TokenKind.Hex, .Text = text.Substring(start + 2, i - start - 2), .Source = text.Substring(start, i - start), .Line = line})
                    Continue While
                End If
                If Char.IsDigit(c) OrElse ((c = "-"c OrElse c = "+"c OrElse c = "."c) AndAlso i + 1 < n AndAlso Char.IsDigit(text(i + 1))) Then
                    i += 1
                    While i < n AndAlso (Char.IsDigit(text(i)) OrElse text(i) = "."c OrElse
                                         ((text(i) = "E"c OrElse text(i) = "e"c) AndAlso i + 1 < n AndAlso (Char.IsDigit(text(i + 1)) OrElse text(i + 1) = "-"c OrElse text(i + 1) = "+"c)) OrElse
                                         ((text(i) = "-"c OrElse text(i) = "+"c) AndAlso (text(i - 1) = "E"c OrElse text(i - 1) = "e"c)))
                        i += 1
                    End While
                    Tokens.Add(New Token With {.Kind = TokenKind.Number, .Text = text.Substring(start, i - start), .Source = text.Substring(start, i - start), .Line = line})
                    Continue While
                End If
                If c = "("c OrElse c = ")"c OrElse c = ","c OrElse c = "="c OrElse c = ";"c Then
                    i += 1
                    Tokens.Add(New Token With {.Kind = TokenKind.Symbol, .Text = c, .Source = c, .Line = line})
                    Continue While
                End If
                ' A word: letters, digits and the signs names use; [bracketed parts] stay in it.
                While i < n
                    Dim d As Char = text(i)
                    If d = "["c Then
                        Dim close As Integer = text.IndexOf("]"c, i)
                        If close < 0 Then Throw New SyntaxErrorException($"SDL: unclosed [ at line {line}.")
                        i = close + 1
                        Continue While
                    End If
                    If Char.IsWhiteSpace(d) OrElse d = "("c OrElse d = ")"c OrElse d = ","c OrElse d = "="c OrElse d = ";"c OrElse d = "'"c Then Exit While
                    i += 1
                End While
                If i = start Then i += 1
                Tokens.Add(New Token With {.Kind = TokenKind.Word, .Text = text.Substring(start, i - start), .Source = text.Substring(start, i - start), .Line = line})
            End While
            Tokens.Add(New Token With {.Kind = TokenKind.End, .Text = String.Empty, .Source = String.Empty, .Line = line})
        End Sub
    End Class

#End Region

#Region " Reading "

    ''' <summary>
    ''' The object of type t that the text describes. baseDirectory resolves relative paths.
    ''' </summary>
    Public Shared Function Deserialize(text As String, t As Type, Optional baseDirectory As GenericPathString = Nothing) As Object
        If text Is Nothing Then Return Nothing
        t = If(t, GetType(Object))
        Try
            Dim r As New Reader(WithoutYamlHeader(text), baseDirectory)
            Dim result As Object = r.ReadTop(t)
            r.ExpectEnd()
            Return result
        Catch ex As SydadexException When IsLanguageType(t)
            ' Expressions and statements may also be given as the script text itself.
            Return ConvertValue(text, t, baseDirectory)
        End Try
    End Function

    ''' <summary>
    ''' Expressions and statements of the language (or lists of statements), which are written as
    ''' their SydadexSql text.
    ''' </summary>
    Private Shared Function IsLanguageType(t As Type) As Boolean
        If t Is Nothing OrElse t Is GetType(Object) Then Return False
        If GetType(IExpression).IsAssignableFrom(t) OrElse GetType(IStatement).IsAssignableFrom(t) OrElse GetType(ISydadexConsulta).IsAssignableFrom(t) Then Return True
        Dim item = ItemTypeOf(t)
        Return item IsNot Nothing AndAlso item IsNot GetType(Object) AndAlso GetType(IStatement).IsAssignableFrom(item)
    End Function

    Private Shared ReadOnly FastCache As New Concurrent.ConcurrentDictionary(Of String, Tuple(Of Date, Long, Object))

    ''' <summary>
    ''' The object of type t in the file, read again only when the file has changed since the last
    ''' read (time and size); callers share the object, so they must not change it.
    ''' </summary>
    Public Shared Function DeserializeFile(file As FileInfo, t As Type, fast As Boolean) As Object
        file.Refresh()
        If Not file.Exists Then Throw New FileNotFoundException(file.FullName)
        Dim key As String = t.FullName & "|" & file.FullName
        Dim cached As Tuple(Of Date, Long, Object) = Nothing
        If fast AndAlso FastCache.TryGetValue(key, cached) AndAlso cached.Item1 = file.LastWriteTimeUtc AndAlso cached.Item2 = file.Length Then Return cached.Item3
        Dim result As Object = Deserialize(IO.File.ReadAllText(file.FullName), t, New GenericPathString(file.Directory))
        If fast Then FastCache(key) = Tuple.Create(file.LastWriteTimeUtc, file.Length, result)
        Return result
    End Function

    ''' <summary>
    ''' Reads the clauses of the text into an existing object (its keyword, if written, must be that
    ''' of the object's class or of one of its bases or interfaces).
    ''' </summary>
    Public Shared Sub DeserializeInto(text As String, target As Object, Optional baseDirectory As GenericPathString = Nothing)
        If text Is Nothing OrElse target Is Nothing Then Return
        Dim r As New Reader(text, baseDirectory)
        r.ReadInto(target)
        r.ExpectEnd()
    End Sub

    ''' <summary>
    ''' The value of one clause of the outer object of the text (its words joined give the property
    ''' name), read as a t, without building the object; Nothing when the text has no such clause.
    ''' </summary>
    Public Shared Function ReadProperty(text As String, propertyName As String, t As Type, Optional baseDirectory As GenericPathString = Nothing) As Object
        If text Is Nothing Then Return Nothing
        Dim r As New Reader(text, baseDirectory)
        Return r.ReadClause(propertyName, If(t, GetType(Object)))
    End Function

    ''' <summary>
    ''' The text after a leading YAML header (between two lines "---"), if there is one.
    ''' </summary>
    Private Shared Function WithoutYamlHeader(text As String) As String
        Dim trimmed As String = text.TrimStart(ChrW(&HFEFF), " "c, ControlChars.Tab, ControlChars.Cr, ControlChars.Lf)
        If Not trimmed.StartsWith("---") Then Return text
        Dim lines = trimmed.Split({vbLf}, StringSplitOptions.None)
        For i As Integer = 1 To lines.Length - 1
            If lines(i).TrimEnd(ControlChars.Cr, " "c) = "---" Then Return String.Join(vbLf, lines.Skip(i + 1))
        Next
        Return text
    End Function

    Private NotInheritable Class Reader
        Private ReadOnly Tokens As List(Of Token)
        Private Position As Integer
        Private ReadOnly BaseDirectory As GenericPathString

        Public Sub New(text As String, baseDirectory As GenericPathString)
            Tokens = New Tokenizer(text).Tokens
            Me.BaseDirectory = baseDirectory
        End Sub

        Private ReadOnly Property Current As Token
            Get
                Return Tokens(Position)
            End Get
        End Property

        Private Function Peek(offset As Integer) As Token
            Return Tokens(Math.Min(Position + offset, Tokens.Count - 1))
        End Function

        Private Function IsSymbol(tk As Token, s As String) As Boolean
            Return tk.Kind = TokenKind.Symbol AndAlso tk.Text = s
        End Function

        Private Function Fail(message As String) As Exception
            Dim tk = Current
            Dim near As String = If(tk.Kind = TokenKind.End, "the end of the text", $"'{tk.Source}'")
            Return New SyntaxErrorException($"SDL, line {tk.Line}, near {near}: {message}")
        End Function

        Private Sub Expect(s As String)
            If Not IsSymbol(Current, s) Then Throw Fail($"{s} expected.")
            Position += 1
        End Sub

        Public Sub ExpectEnd()
            While IsSymbol(Current, ";")
                Position += 1
            End While
            If Current.Kind <> TokenKind.End Then Throw Fail("unexpected text after the end of the object.")
        End Sub

        Public Function ReadTop(t As Type) As Object
            ' An object written without keyword (its class has none) is its clauses alone; for an
            ' interface or abstract type, they are read into the class that implements it.
            Dim target As Type = If(Nullable.GetUnderlyingType(t), t)
            If Not IsScalar(target) AndAlso ItemTypeOf(target) Is Nothing AndAlso DictionaryTypesOf(target) Is Nothing AndAlso
               target IsNot GetType(Object) AndAlso Current.Kind = TokenKind.Word AndAlso Not IsLiteralWord(Current.Text) AndAlso
               MatchKeyword(Function(c) Fits(c, target)) Is Nothing Then
                Dim concrete As Type = If(target.IsInterface OrElse target.IsAbstract, ChooseConcrete(target, target), target)
                If FindProperty(concrete, 0) Is Nothing Then Throw Fail($"no keyword of the loaded types gives a {t.Name} here.")
                Dim obj As Object = CreateInstance(concrete)
                ReadClauses(obj, obj.GetType, False)
                Return obj
            End If
            Return ReadValue(t, True)
        End Function

        Public Function ReadClause(propertyName As String, t As Type) As Object
            Dim wanted As String = propertyName.Replace(" ", "").Replace("_", "")
            Dim depth As Integer = 0
            ' Clauses of the outer object are those outside parentheses, or inside the first pair
            ' when the text starts with one.
            Dim head = MatchKeyword(Function(c) True)
            If head IsNot Nothing Then Position += head.Item2
            Dim outer As Integer = If(IsSymbol(Current, "("), 1, 0)
            While Current.Kind <> TokenKind.End
                If IsSymbol(Current, "(") Then
                    depth += 1
                ElseIf IsSymbol(Current, ")") Then
                    depth -= 1
                ElseIf depth = outer AndAlso Current.Kind = TokenKind.Word Then
                    Dim joined As String = String.Empty
                    For k As Integer = 0 To 7
                        If Peek(k).Kind <> TokenKind.Word Then Exit For
                        joined &= Peek(k).Text.Replace("_", "")
                        If joined.Equals(wanted, StringComparison.OrdinalIgnoreCase) AndAlso Peek(k + 1).Kind <> TokenKind.End Then
                            Position += k + 1
                            If IsSymbol(Current, "=") Then Position += 1
                            Return ReadValue(t, False)
                        End If
                    Next
                End If
                Position += 1
            End While
            Return Nothing
        End Function

        Public Sub ReadInto(target As Object)
            Dim t As Type = target.GetType
            Dim st As Type = If(t.SerializationType, t)
            Dim match = MatchKeyword(Function(x) x.IsAssignableFrom(t) OrElse x Is st)
            If match IsNot Nothing Then Position += match.Item2
            If IsSymbol(Current, "(") Then
                ReadClauses(target, t, True)
            Else
                ReadClauses(target, t, False)
            End If
        End Sub

        Private Shared Function IsLiteralWord(w As String) As Boolean
            Select Case w.ToUpperInvariant
                Case "NULL", "TRUE", "FALSE", "ENCRYPTED"
                    Return True
            End Select
            Return False
        End Function

        ''' <summary>
        ''' The longest keyword that starts here among the SDL types accepted; its type and its
        ''' number of words.
        ''' </summary>
        Private Function MatchKeyword(accept As Func(Of Type, Boolean)) As Tuple(Of Type, Integer)
            Refresh()
            Dim words As New List(Of String)
            Dim k As Integer = 0
            While Peek(k).Kind = TokenKind.Word AndAlso k < 8
                words.Add(Peek(k).Text.ToUpperInvariant)
                k += 1
            End While
            For count As Integer = words.Count To 1 Step -1
                Dim key As String = String.Join(" ", words.Take(count))
                Dim candidates As List(Of Type) = Nothing
                If _Keywords.TryGetValue(key, candidates) Then
                    Dim chosen = candidates.Where(accept).OrderBy(Function(c) If(c.SdlAttribute?.Name.Equals(key, StringComparison.OrdinalIgnoreCase), 0, 1)).
                                                         ThenBy(Function(c) If(c.IsInterface OrElse c.IsAbstract, 1, 0)).FirstOrDefault
                    If chosen IsNot Nothing Then Return Tuple.Create(chosen, count)
                End If
            Next
            Return Nothing
        End Function

        ''' <summary>
        ''' Whether an object (or what its serializer gives) of type candidate can stand where t is
        ''' expected.
        ''' </summary>
        Private Shared Function Fits(candidate As Type, t As Type) As Boolean
            If t Is GetType(Object) OrElse t.IsAssignableFrom(candidate) Then Return True
            Dim item = CustomSerializerItemType(candidate)
            If item IsNot Nothing AndAlso (t.IsAssignableFrom(item) OrElse If(Nullable.GetUnderlyingType(t), t).IsAssignableFrom(item)) Then Return True
            Dim conv = ConverterItemType(candidate)
            If conv IsNot Nothing AndAlso t.IsAssignableFrom(conv) Then Return True
            ' An interface with SDL whose implementations are what is expected.
            If (candidate.IsInterface OrElse candidate.IsAbstract) AndAlso Not t.IsValueType Then
                Return ConcreteClasses(candidate).Any(Function(c) t.IsAssignableFrom(c))
            End If
            Return False
        End Function

        Private Function ReadValue(t As Type, topLevel As Boolean) As Object
            Dim tk = Current
            Select Case tk.Kind
                Case TokenKind.End
                    Throw Fail("a value expected.")
                Case TokenKind.Text
                    Position += 1
                    Return ConvertTo(tk.Text, t)
                Case TokenKind.Number
                    Position += 1
                    Return ConvertTo(ParseNumber(tk.Text), t)
                Case TokenKind.Hex
                    Position += 1
                    Return ConvertTo(Convert.FromHexString(tk.Text), t)
                Case TokenKind.Symbol
                    If tk.Text = "(" Then Return ReadParenthesized(t)
                    Throw Fail("a value expected.")
            End Select

            ' Words
            Select Case tk.Text.ToUpperInvariant
                Case "NULL"
                    Position += 1
                    Return Nothing
                Case "TRUE", "FALSE"
                    If Not IsKeywordStart(t) Then
                        Position += 1
                        Return ConvertTo(tk.Text.ToUpperInvariant = "TRUE", t)
                    End If
                Case "ENCRYPTED"
                    If Peek(1).Kind = TokenKind.Text Then
                        Position += 2
                        Dim inner As New Reader(Decrypt(Peek(-1).Text), BaseDirectory)
                        Dim v = inner.ReadValue(t, False)
                        inner.ExpectEnd()
                        Return v
                    End If
            End Select

            Dim target As Type = If(Nullable.GetUnderlyingType(t), t)
            Dim match = MatchKeyword(Function(c) Fits(c, target))
            If match IsNot Nothing Then
                Position += match.Item2
                Return ReadObjectBody(match.Item1, t, topLevel)
            End If
            If target.IsEnum Then Return ReadEnum(target)
            If target Is GetType(Object) OrElse target Is GetType(String) Then
                Position += 1
                Return tk.Text
            End If
            If Not target.IsInterface AndAlso Not target.IsAbstract Then
                ' A bare word, written by hand, for a class built from text (a colour name...).
                Try
                    Dim v = ConvertValue(tk.Text, t, BaseDirectory)
                    Position += 1
                    Return v
                Catch ex As Exception
                    ' Reported below.
                End Try
            End If
            Throw Fail($"no keyword of the loaded types gives a {t.Name} here.")
        End Function

        Public Function IsKeywordStart(t As Type) As Boolean
            If t Is GetType(Boolean) OrElse t Is GetType(Boolean?) OrElse t Is GetType(Object) Then Return False
            Return MatchKeyword(Function(c) Fits(c, t)) IsNot Nothing
        End Function

        Private Function ReadEnum(t As Type) As Object
            Dim text As String = Current.Text
            Position += 1
            ' Flags written as A | B
            While Current.Kind = TokenKind.Word AndAlso Current.Text = "|" AndAlso Peek(1).Kind = TokenKind.Word
                text &= ", " & Peek(1).Text
                Position += 2
            End While
            Dim result As Object = Nothing
            If [Enum].TryParse(t, text, True, result) Then Return result
            Position -= 1
            Throw Fail($"{text} is not a value of {t.Name}.")
        End Function

        Private Shared Function ParseNumber(text As String) As Object
            Dim l As Long
            If Long.TryParse(text, NumberStyles.AllowLeadingSign, CultureInfo.InvariantCulture, l) Then
                If l >= Integer.MinValue AndAlso l <= Integer.MaxValue Then Return CInt(l)
                Return l
            End If
            Dim m As Decimal
            If Not text.Contains("E") AndAlso Not text.Contains("e") AndAlso Decimal.TryParse(text, NumberStyles.Float, CultureInfo.InvariantCulture, m) Then Return m
            Return Double.Parse(text, NumberStyles.Float, CultureInfo.InvariantCulture)
        End Function

        ''' <summary>
        ''' ( ... ): a list, a dictionary, or the clauses of an object of the expected type itself.
        ''' </summary>
        Private Function ReadParenthesized(t As Type) As Object
            Dim target As Type = If(Nullable.GetUnderlyingType(t), t)
            Dim dicTypes = DictionaryTypesOf(target)
            If dicTypes IsNot Nothing AndAlso target.SerializationType Is Nothing Then Return ReadDictionary(target, dicTypes)
            Dim itemType = ItemTypeOf(target)
            If itemType IsNot Nothing AndAlso target.SerializationType Is Nothing Then Return ReadList(target, itemType)
            If target Is GetType(Object) Then Return ReadList(GetType(List(Of Object)), GetType(Object))
            Dim obj As Object = CreateInstance(target)
            ReadClauses(obj, obj.GetType, True)
            Return Finish(obj, t)
        End Function

        Private Function ReadList(t As Type, itemType As Type) As Object
            Expect("(")
            Dim items As New List(Of Object)
            While Not IsSymbol(Current, ")")
                items.Add(ReadValue(itemType, False))
                If IsSymbol(Current, ",") OrElse IsSymbol(Current, ";") Then
                    Position += 1
                ElseIf Not IsSymbol(Current, ")") Then
                    Throw Fail(", or ) expected.")
                End If
            End While
            Expect(")")
            Return MakeList(t, itemType, items)
        End Function

        Private Function ReadDictionary(t As Type, types As Type()) As Object
            Expect("(")
            Dim dic As IDictionary = CType(CreateInstance(If(t.IsInterface OrElse t.IsAbstract, GetType(Dictionary(Of ,)).MakeGenericType(types), t)), IDictionary)
            While Not IsSymbol(Current, ")")
                Dim key = ReadValue(types(0), False)
                Expect("=")
                dic(key) = ReadValue(types(1), False)
                If IsSymbol(Current, ",") OrElse IsSymbol(Current, ";") Then
                    Position += 1
                ElseIf Not IsSymbol(Current, ")") Then
                    Throw Fail(", or ) expected.")
                End If
            End While
            Expect(")")
            Return dic
        End Function

        ''' <summary>
        ''' After the keyword of type: an optional content value, then the clauses.
        ''' </summary>
        Private Function ReadObjectBody(type As Type, expected As Type, topLevel As Boolean) As Object
            Dim st As Type = If(type.SerializationType, type)
            Dim mode As SerializationModes = If(st.SdlAttribute?.Mode, SerializationModes.Default)
            Dim obj As Object

            If StartsContent(type) Then
                Dim concrete As Type = ChooseConcrete(type, expected)
                Dim content As PropertyInfo = concrete.GetSerializableProperties.FirstOrDefault(Function(p) p.IsDefined(GetType(ContentAttribute), True))
                If content Is Nothing AndAlso mode.HasFlag(SerializationModes.Text) AndAlso HasDefaultConstructor(concrete) Then
                    Dim props = concrete.GetSerializableProperties.ToList
                    If props.Count = 1 Then content = props(0)
                End If
                If content IsNot Nothing Then
                    obj = CreateInstance(concrete)
                    SetProperty(obj, content, ReadPropertyValue(content, concrete))
                Else
                    ' Built from that value (ICustomSerialize and other classes with such a constructor);
                    ' else, as actions are written by hand, the value of their main property.
                    Dim value As Object = ReadValue(GetType(Object), False)
                    obj = If(value Is Nothing, CreateInstance(concrete), Construct(concrete, value))
                    If obj Is Nothing Then
                        Dim main As PropertyInfo = MainProperty(concrete, value)
                        If main Is Nothing OrElse Not HasDefaultConstructor(concrete) Then Throw Fail($"{concrete.Name} cannot be built from {value}.")
                        obj = CreateInstance(concrete)
                        SetProperty(obj, main, value)
                    End If
                End If
            Else
                obj = CreateInstance(ChooseConcrete(type, expected))
            End If

            If IsSymbol(Current, "(") Then
                ReadClauses(obj, obj.GetType, True)
            ElseIf topLevel Then
                ReadClauses(obj, obj.GetType, False)
            End If
            ' Once its properties are read, as the JSON reader does.
            If TypeOf obj Is IInitialize Then DirectCast(obj, IInitialize).Initialize()
            Return Finish(obj, expected)
        End Function

        ''' <summary>
        ''' A content value follows the keyword (a literal, or a keyword of another object), rather
        ''' than clauses or the end of the object.
        ''' </summary>
        Private Function StartsContent(type As Type) As Boolean
            Dim tk = Current
            If IsSymbol(tk, "(") Then
                ' A list content is enclosed too; it is told from the clauses by its first item.
                Dim content = ChooseConcrete(type, type).GetSerializableProperties.FirstOrDefault(Function(p) p.IsDefined(GetType(ContentAttribute), True))
                If content Is Nothing OrElse (ItemTypeOf(content.PropertyType) Is Nothing AndAlso DictionaryTypesOf(content.PropertyType) Is Nothing) Then Return False
                Dim saved As Integer = Position
                Position += 1
                Dim isClause As Boolean = Current.Kind = TokenKind.Word AndAlso FindProperty(type, 0) IsNot Nothing AndAlso
                                          MatchKeyword(Function(c) True) Is Nothing
                Position = saved
                Return Not isClause
            End If
            Select Case tk.Kind
                Case TokenKind.Text, TokenKind.Number, TokenKind.Hex
                    Return True
                Case TokenKind.Word
                    ' Only a class that takes a content can be followed by a keyword of its own
                    ' content; otherwise the words are the clauses of its owner.
                    If FindProperty(type, 0) IsNot Nothing OrElse Not TakesContent(type) Then Return False
                    If IsLiteralWord(tk.Text) Then Return True
                    Return MatchKeyword(Function(c) True) IsNot Nothing
            End Select
            Return False
        End Function

        ''' <summary>
        ''' The property a value written right after the keyword goes to, when the class has no
        ''' Content: the first of its own properties that is a file, directory, address or location
        ''' the value gives, else its first text property.
        ''' </summary>
        Private Function MainProperty(t As Type, value As Object) As PropertyInfo
            Dim own = t.GetSerializableProperties.OrderBy(Function(p) If(p.DeclaringType Is t, 0, 1)).ToList
            For Each p In own
                Dim pt = p.PropertyType
                Dim isLocation As Boolean = GetType(FileSystemInfo).IsAssignableFrom(pt) OrElse pt Is GetType(Uri) OrElse
                    GetType(ICustomSerialize).IsAssignableFrom(pt) OrElse
                    ((pt.IsInterface OrElse pt.IsAbstract) AndAlso ConcreteClasses(pt).Any(Function(c) GetType(ICustomSerialize).IsAssignableFrom(c)))
                If Not isLocation Then Continue For
                Try
                    If ConvertValue(value, pt, BaseDirectory) IsNot Nothing Then Return p
                Catch ex As Exception
                    ' Not this one.
                End Try
            Next
            If TypeOf value Is String Then Return own.FirstOrDefault(Function(p) p.PropertyType Is GetType(String))
            Return Nothing
        End Function

        ''' <summary>
        ''' INTO database[schema] (or database.schema, or schema) of hand-written actions: the schema
        ''' goes to TargetSchema, the database to TargetDatabase or, by name, to the connection
        ''' (Connection or TargetConnection).
        ''' </summary>
        Private Function ReadInto(obj As Object, t As Type) As Boolean
            If Not (Current.Kind = TokenKind.Word AndAlso Current.Text.Equals("INTO", StringComparison.OrdinalIgnoreCase)) Then Return False
            Dim target = Peek(1)
            If target.Kind <> TokenKind.Word AndAlso target.Kind <> TokenKind.Text Then Return False
            Dim props = t.GetSerializableProperties.ToList
            Dim prop = Function(name As String) props.FirstOrDefault(Function(p) p.Name.Equals(name, StringComparison.OrdinalIgnoreCase))
            Dim text As String = target.Text
            Dim database As String = Nothing, schema As String = Nothing
            Dim bracket As Integer = text.IndexOf("["c)
            If bracket > 0 AndAlso text.EndsWith("]") Then
                database = text.Substring(0, bracket).TrimEnd("."c)
                schema = text.Substring(bracket + 1, text.Length - bracket - 2)
            ElseIf text.Contains("."c) Then
                database = text.Substring(0, text.LastIndexOf("."c)).Trim("["c, "]"c)
                schema = text.Substring(text.LastIndexOf("."c) + 1).Trim("["c, "]"c)
            Else
                schema = text.Trim("["c, "]"c)
            End If
            Dim schemaProp = prop("TargetSchema")
            Dim databaseProp = If(prop("TargetDatabase"), If(prop("TargetConnection"), prop("Connection")))
            If schemaProp Is Nothing AndAlso databaseProp Is Nothing Then Return False
            Position += 2
            If schema IsNot Nothing AndAlso schemaProp IsNot Nothing Then SetProperty(obj, schemaProp, schema)
            If database IsNot Nothing AndAlso databaseProp IsNot Nothing Then
                If databaseProp.PropertyType Is GetType(String) Then
                    SetProperty(obj, databaseProp, database)
                Else
                    SetProperty(obj, databaseProp, NamedObject(databaseProp.PropertyType, database))
                End If
            End If
            Return True
        End Function

        ''' <summary>
        ''' An object of t that stands for the one with that name: built from the name, or a class
        ''' of t with a text property ending in Name (DatasourceName) set to it.
        ''' </summary>
        Private Function NamedObject(t As Type, name As String) As Object
            Dim built = BuildFrom(t, name, BaseDirectory, 0)
            If built IsNot Nothing Then Return built
            ' The class made to stand for a named one (DatasourceName beside Name) first.
            For Each c In ConcreteClasses(t).Where(AddressOf HasDefaultConstructor).
                          OrderByDescending(Function(x) x.GetSerializableProperties.Where(Function(p) p.PropertyType Is GetType(String) AndAlso p.Name.EndsWith("Name", StringComparison.OrdinalIgnoreCase)).
                                                                                   Select(Function(p) p.Name.Length).DefaultIfEmpty(0).Max)
                Dim named = c.GetSerializableProperties.Where(Function(p) p.PropertyType Is GetType(String) AndAlso p.Name.EndsWith("Name", StringComparison.OrdinalIgnoreCase)).ToList
                If named.Count = 0 Then Continue For
                Dim o = CreateInstance(c)
                For Each p In named
                    p.SetValue(o, name)
                Next
                Return o
            Next
            Throw Fail($"no {t.Name} can be named {name}.")
        End Function

        Private Shared Function TakesContent(type As Type) As Boolean
            If GetType(ICustomSerialize).IsAssignableFrom(type) Then Return True
            If If(type.SerializationType?.SdlAttribute?.Mode, SerializationModes.Default).HasFlag(SerializationModes.Text) Then Return True
            Dim classes = If(type.IsInterface OrElse type.IsAbstract, ConcreteClasses(type), {type})
            Return classes.Any(Function(c) GetType(ICustomSerialize).IsAssignableFrom(c) OrElse
                                   c.GetSerializableProperties.Any(Function(p) p.IsDefined(GetType(ContentAttribute), True)))
        End Function

        Private Function ChooseConcrete(type As Type, expected As Type) As Type
            If type.IsClass AndAlso Not type.IsAbstract Then Return type
            Dim target As Type = If(Nullable.GetUnderlyingType(expected), expected)
            Dim candidates = ConcreteClasses(type).Where(Function(c) (target Is GetType(Object) OrElse target.IsAssignableFrom(c)) AndAlso HasDefaultConstructor(c)).ToList
            If candidates.Count = 0 Then Throw Fail($"no class implements {type.Name}.")
            ' The one without keyword of its own implements the keyword of the interface.
            Return candidates.OrderBy(Function(c) If(c.HasSdl, 1, 0)).ThenBy(Function(c) c.FullName.Length).First
        End Function

        ''' <summary>
        ''' What stands for the object where t is expected: the item of a serializer, the result of a
        ''' converter, or the object.
        ''' </summary>
        Private Function Finish(obj As Object, t As Type) As Object
            If TypeOf obj Is IFileSystemSerializer AndAlso BaseDirectory IsNot Nothing Then DirectCast(obj, IFileSystemSerializer).BaseDirectory = BaseDirectory
            If t IsNot Nothing AndAlso t.IsInstanceOfType(obj) Then Return obj
            If TypeOf obj Is IDeserializer Then Return DirectCast(obj, IDeserializer).Deserialize
            Dim conv = ConverterItemType(obj.GetType)
            If conv IsNot Nothing Then Return obj.GetType.GetProperty("Convert").GetValue(obj)
            Dim item = CustomSerializerItemType(obj.GetType)
            If item IsNot Nothing Then Return obj.GetType.GetProperties.First(Function(p) p.Name = "Item").GetValue(obj)
            Return obj
        End Function

        ''' <summary>
        ''' Clauses (property name words, optional =, value) up to the closing parenthesis, or, when
        ''' not enclosed, while the words name a property.
        ''' </summary>
        Private Sub ReadClauses(obj As Object, t As Type, enclosed As Boolean)
            If enclosed Then Expect("(")
            Dim read As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
            Do
                While enclosed AndAlso (IsSymbol(Current, ",") OrElse IsSymbol(Current, ";"))
                    Position += 1
                End While
                If enclosed AndAlso IsSymbol(Current, ")") Then Exit Do
                If Current.Kind <> TokenKind.Word Then
                    If enclosed OrElse Current.Kind <> TokenKind.End AndAlso Not IsSymbol(Current, ")") AndAlso Not IsSymbol(Current, ",") AndAlso Not IsSymbol(Current, ";") Then
                        If enclosed Then Throw Fail("a property name expected.")
                    End If
                    Exit Do
                End If
                Dim found = FindProperty(t, 0)
                If found Is Nothing Then
                    If ReadInto(obj, t) Then Continue Do
                    If enclosed Then Throw Fail($"{t.Name} has no property {Current.Text}.")
                    Exit Do
                End If
                Position += found.Item2
                If IsSymbol(Current, "=") Then Position += 1
                Dim p As PropertyInfo = found.Item1
                SetProperty(obj, p, ReadPropertyValue(p, t))
                read.Add(p.Name)
            Loop
            If enclosed Then Expect(")")
            ApplyDefaults(obj, t, read)
        End Sub

        ''' <summary>
        ''' Properties with DefaultValue left out of the text take that value.
        ''' </summary>
        Private Shared Sub ApplyDefaults(obj As Object, t As Type, read As HashSet(Of String))
            For Each p In t.GetSerializableProperties
                If read.Contains(p.Name) OrElse p.GetSetMethod Is Nothing Then Continue For
                Dim att = p.GetCustomAttribute(Of DefaultValueAttribute)(True)
                If att Is Nothing Then Continue For
                Try
                    Dim v = ConvertValue(att.Value, p.PropertyType, Nothing)
                    If Not SameValue(p.GetValue(obj), v) Then p.SetValue(obj, v)
                Catch ex As Exception
                    ' A default that does not fit the property is left alone.
                End Try
            Next
        End Sub

        Private Function ReadPropertyValue(p As PropertyInfo, owner As Type) As Object
            If p.IsDefined(GetType(SerializeAsStringAttribute), True) AndAlso Current.Kind = TokenKind.Text Then
                Position += 1
                Return ConvertTo(Peek(-1).Text, p.PropertyType)
            End If
            Return ReadValue(p.PropertyType, False)
        End Function

        ''' <summary>
        ''' The property whose name (words joined) or former name the words starting here give,
        ''' the longest first; with the number of words.
        ''' </summary>
        Private Function FindProperty(t As Type, offset As Integer) As Tuple(Of PropertyInfo, Integer)
            Dim props = t.GetSerializableProperties
            Dim words As New List(Of String)
            Dim k As Integer = offset
            While Peek(k).Kind = TokenKind.Word AndAlso k - offset < 8
                words.Add(Peek(k).Text)
                k += 1
            End While
            For count As Integer = words.Count To 1 Step -1
                Dim joined As String = String.Concat(words.Take(count)).Replace("_", "")
                Dim p = props.FirstOrDefault(Function(x) x.Name.Replace("_", "").Equals(joined, StringComparison.OrdinalIgnoreCase) OrElse
                                                 x.GetCustomAttributes(GetType(ObsoleteNameAttribute), True).OfType(Of ObsoleteNameAttribute).
                                                 Any(Function(o) o.Name.Replace(" ", "").Replace("_", "").Equals(joined, StringComparison.OrdinalIgnoreCase)))
                If p IsNot Nothing Then Return Tuple.Create(p, count)
            Next
            ' Written by hand, a single word may stand for the one property whose name starts or
            ' ends with it (CLEAN for CleanMode, PREFIX for TablePrefix, ZIP for ZipFiles), unless the words there write a keyword.
            Dim written As String = String.Join(" ", words) & " "
            If words.Count > 0 AndAlso Not _Keywords.Keys.Any(Function(key) written.StartsWith(key & " ", StringComparison.OrdinalIgnoreCase)) Then
                Dim w As String = words(0)
                Dim matches = props.Where(Function(x) x.Name.StartsWith(w, StringComparison.OrdinalIgnoreCase) OrElse x.Name.EndsWith(w, StringComparison.OrdinalIgnoreCase)).ToList
                If matches.Count = 1 Then Return Tuple.Create(matches(0), 1)
            End If
            Return Nothing
        End Function

        Private Sub SetProperty(obj As Object, p As PropertyInfo, value As Object)
            Dim setter = p.GetSetMethod
            ' A list the owner already holds, of a class of its own, is filled rather than replaced.
            Dim fill As Boolean = setter Is Nothing
            If Not fill AndAlso value IsNot Nothing AndAlso Not p.PropertyType.IsInstanceOfType(value) AndAlso TypeOf value Is IEnumerable AndAlso
               Not p.PropertyType.IsInterface AndAlso Not p.PropertyType.IsArray AndAlso IsFillableList(p.PropertyType) Then
                fill = p.GetValue(obj) IsNot Nothing
            End If
            If fill Then
                ' A list without setter is filled in place.
                Dim current = p.GetValue(obj)
                If current Is Nothing Then Throw Fail($"{p.Name} cannot be set.")
                If TypeOf current Is IDictionary AndAlso TypeOf value Is IDictionary Then
                    Dim d = DirectCast(current, IDictionary)
                    d.Clear()
                    For Each e As DictionaryEntry In DirectCast(value, IDictionary)
                        d(e.Key) = e.Value
                    Next
                ElseIf TypeOf current Is IList Then
                    Dim l = DirectCast(current, IList)
                    l.Clear()
                    For Each item In If(CType(value, IEnumerable), Array.Empty(Of Object)())
                        l.Add(item)
                    Next
                Else
                    Dim add = current.GetType.GetMethod("Add", {ItemTypeOf(current.GetType)})
                    current.GetType.GetMethod("Clear", Type.EmptyTypes)?.Invoke(current, Nothing)
                    For Each item In If(CType(value, IEnumerable), Array.Empty(Of Object)())
                        add.Invoke(current, {item})
                    Next
                End If
                Return
            End If
            Dim v As Object = ConvertTo(value, p.PropertyType)
            Try
                p.SetValue(obj, v)
            Catch ex As TargetInvocationException
                Throw New SydadexException($"SDL, line {Peek(-1).Line}: {p.Name} of {obj.GetType.Name} could not be set: {ex.InnerException?.Message}", ex.InnerException)
            End Try
            ' Children point at their owner.
            SetParent(v, obj)
        End Sub

        Private Shared Sub SetParent(child As Object, owner As Object)
            If child Is Nothing OrElse IsScalar(child.GetType) Then Return
            If TypeOf child Is IEnumerable AndAlso Not TypeOf child Is String Then
                For Each c In DirectCast(child, IEnumerable)
                    If c IsNot Nothing AndAlso Not IsScalar(c.GetType) AndAlso Not TypeOf c Is IEnumerable Then SetParent(c, owner)
                Next
                Return
            End If
            For Each p In child.GetType.GetProperties(BindingFlags.Public Or BindingFlags.Instance)
                If p.IsDefined(GetType(ParentAttribute), True) AndAlso p.GetSetMethod IsNot Nothing AndAlso p.PropertyType.IsInstanceOfType(owner) Then
                    p.SetValue(child, owner)
                End If
            Next
        End Sub

        Private Function CreateInstance(t As Type) As Object
            Dim concrete As Type = t
            If t.IsInterface OrElse t.IsAbstract Then concrete = ChooseConcrete(t, t)
            If concrete.IsGenericType AndAlso concrete.GetGenericTypeDefinition Is GetType(Nullable(Of )) Then concrete = Nullable.GetUnderlyingType(concrete)
            Try
                Return Activator.CreateInstance(concrete, True)
            Catch ex As MissingMethodException
                Throw Fail($"{concrete.Name} has no constructor without parameters.")
            Catch ex As TargetInvocationException
                Throw New SydadexException($"SDL: {concrete.Name} could not be created.", ex.InnerException)
            End Try
        End Function

        Private Function ConvertTo(value As Object, t As Type) As Object
            Try
                Return ConvertValue(value, t, BaseDirectory)
            Catch ex As SyntaxErrorException
                Throw
            Catch ex As Exception
                Dim reason As String = If(ex.InnerException?.Message, ex.Message)
                Throw New SyntaxErrorException($"SDL, line {Peek(-1).Line}: {value} is not a {t.Name} ({reason}).")
            End Try
        End Function

        Private Function Construct(t As Type, value As Object) As Object
            Return BuildFrom(t, value, BaseDirectory, 0)
        End Function

    End Class

    Private Shared Function MakeList(t As Type, itemType As Type, items As List(Of Object)) As Object
        Dim typed As IList = CType(Activator.CreateInstance(GetType(List(Of )).MakeGenericType(itemType)), IList)
        For Each i In items
            typed.Add(ConvertValue(i, itemType, Nothing))
        Next
        If t.IsArray Then
            Dim arr = Array.CreateInstance(itemType, typed.Count)
            typed.CopyTo(arr, 0)
            Return arr
        End If
        If t.IsAssignableFrom(typed.GetType) Then Return typed
        If Not t.IsInterface AndAlso Not t.IsAbstract Then
            ' Another list class: filled through its Add, or built from the list. One that
            ' cannot be built here is given as the plain list, to fill the one its owner holds.
            Dim ctor = t.GetConstructor({GetType(IEnumerable(Of )).MakeGenericType(itemType)})
            If ctor IsNot Nothing Then Return ctor.Invoke({typed})
            If Not HasDefaultConstructor(t) Then Return typed
            Dim result = Activator.CreateInstance(t, True)
            Dim add = t.GetMethod("Add", {itemType})
            For Each i In typed
                If add IsNot Nothing Then add.Invoke(result, {i}) Else DirectCast(result, IList).Add(i)
            Next
            Return result
        End If
        Return typed
    End Function

    ''' <summary>
    ''' The value as a t: the same object when it fits, a parse of the text for scalars, a list for
    ''' lists, otherwise an object of t (or a serializer or converter of t) built from the value;
    ''' relative paths are taken from baseDirectory. SydadexException when nothing gives a t.
    ''' </summary>
    Public Shared Function ConvertValue(value As Object, t As Type, baseDirectory As GenericPathString) As Object
        Try
            Return ConvertValueCore(value, t, baseDirectory)
        Catch ex As Exception When Not TypeOf ex Is SydadexException
            Throw New SydadexException($"SDL: {value} is not a {t?.Name}.", ex)
        End Try
    End Function

    Private Shared Function ConvertValueCore(value As Object, t As Type, baseDirectory As GenericPathString) As Object
        If t Is Nothing OrElse t Is GetType(Object) Then Return value
        Dim target As Type = If(Nullable.GetUnderlyingType(t), t)
        If value Is Nothing OrElse TypeOf value Is DBNull Then
            If target.IsValueType AndAlso Nullable.GetUnderlyingType(t) Is Nothing Then Return Activator.CreateInstance(target)
            Return Nothing
        End If
        If target.IsInstanceOfType(value) Then Return value
        Dim text As String = TryCast(value, String)
        Dim inv = CultureInfo.InvariantCulture

        If target Is GetType(String) Then
            If TypeOf value Is IFormattable Then Return DirectCast(value, IFormattable).ToString(Nothing, inv)
            Return value.ToString
        End If
        If target.IsEnum Then
            If text IsNot Nothing Then Return [Enum].Parse(target, text.Replace("|", ","), True)
            Return [Enum].ToObject(target, value)
        End If
        If target Is GetType(Boolean) Then
            If text IsNot Nothing Then
                Select Case text.Trim.ToUpperInvariant
                    Case "TRUE", "1", "YES", "SI", "SÍ", "-1"
                        Return True
                    Case "FALSE", "0", "NO", ""
                        Return False
                End Select
            End If
            Return Convert.ToBoolean(value, inv)
        End If
        If target Is GetType(Char) AndAlso text IsNot Nothing AndAlso text.Length = 1 Then Return text(0)
        If target.IsPrimitive OrElse target Is GetType(Decimal) Then Return Convert.ChangeType(value, target, inv)
        If text IsNot Nothing Then
            Select Case target
                Case GetType(Date)
                    Return Date.Parse(text, inv, DateTimeStyles.RoundtripKind)
                Case GetType(DateTimeOffset)
                    Return DateTimeOffset.Parse(text, inv, DateTimeStyles.RoundtripKind)
                Case GetType(TimeSpan)
                    Return TimeSpan.Parse(text, inv)
                Case GetType(Guid)
                    Return Guid.Parse(text)
                Case GetType(System.Version)
                    Return System.Version.Parse(text)
                Case GetType(Uri)
                    Return New Uri(text, UriKind.RelativeOrAbsolute)
                Case GetType(FileInfo)
                    Return New FileInfo(ResolvePath(text, baseDirectory))
                Case GetType(DirectoryInfo)
                    Return New DirectoryInfo(ResolvePath(text, baseDirectory))
                Case GetType(FileSystemInfo)
                    ' A directory, unless the path has an extension and names no directory there.
                    Dim full = ResolvePath(text, baseDirectory)
                    If Directory.Exists(full) OrElse Not Path.HasExtension(full) Then Return New DirectoryInfo(full)
                    Return New FileInfo(full)
                Case GetType(CultureInfo)
                    Return CultureInfo.GetCultureInfo(text)
                Case GetType(Byte())
                    Return Convert.FromHexString(If(text.StartsWith("0x", StringComparison.OrdinalIgnoreCase), text.Substring(2), text))
                Case GetType(XDocument)
                    Return XDocument.Parse(text)
            End Select
            If GetType(Type).IsAssignableFrom(target) Then Return Type.GetType(text, True)
            If GetType(IExpression).IsAssignableFrom(target) Then
                Dim expr = ToExpression(text)
                If target.IsInstanceOfType(expr) Then Return expr
                value = expr
            ElseIf IsLanguageType(target) Then
                ' The statements of the script: the list, or the one statement of that type.
                Dim statements = ExtensionesParaParser.ToStatements(text).ToList
                If target.IsInstanceOfType(statements) Then Return statements
                Dim item = ItemTypeOf(target)
                If item IsNot Nothing Then Return MakeList(target, item, statements.Cast(Of Object).ToList)
                Dim ofType = statements.Where(Function(x) target.IsInstanceOfType(x)).ToList
                If statements.Count = 1 AndAlso ofType.Count = 1 Then Return ofType(0)
                Throw New SyntaxErrorException($"SDL: the script holds {statements.Count} statements, not one {t.Name}.")
            End If
        End If
        If target Is GetType(Date) AndAlso TypeOf value Is DateTimeOffset Then Return DirectCast(value, DateTimeOffset).DateTime

        Dim itemType = ItemTypeOf(target)
        If itemType IsNot Nothing AndAlso TypeOf value Is IEnumerable AndAlso Not TypeOf value Is String Then
            Return MakeList(target, itemType, DirectCast(value, IEnumerable).Cast(Of Object).ToList)
        End If
        ' One text where a list is expected: the list of that one text (as an item: "ana R" for rules of access).
        If itemType IsNot Nothing AndAlso text IsNot Nothing Then Return MakeList(target, itemType, New List(Of Object) From {text})

        ' A dictionary of expressions (the header of a file) gives an object of the class with those properties.
        If TypeOf value Is ExpressionDictionary AndAlso target.IsClass AndAlso Not target.IsAbstract AndAlso target.GetConstructor(Type.EmptyTypes) IsNot Nothing Then
            Dim header = DirectCast(value, ExpressionDictionary)
            Dim obj = Activator.CreateInstance(target)
            For Each p In target.GetProperties.Where(Function(x) x.CanWrite AndAlso x.GetIndexParameters.Length = 0 AndAlso header.ContainsKey(x.Name))
                p.SetValue(obj, header.GetItem(p.Name, p.PropertyType))
            Next
            Return obj
        End If
        Dim built = BuildFrom(target, value, baseDirectory, 0)
        If built IsNot Nothing Then Return built
        ' A text where an interface is expected, started by the keyword of such an object (its words before any quote or bracket tell
        ' it), is the SDL of that object: the data source of a header line.
        Dim keyword = text IsNot Nothing AndAlso target.IsInterface AndAlso New Reader(text.Split("'"c, "["c)(0), Nothing).IsKeywordStart(target)
        If keyword Then Return Deserialize(text, target, baseDirectory)
        Throw New SydadexException($"SDL: {value} is not a {t.Name}.")
    End Function

    Private Shared Function ResolvePath(path As String, baseDirectory As GenericPathString) As String
        If baseDirectory Is Nothing OrElse IO.Path.IsPathRooted(path) Then Return path
        Return IO.Path.Combine(baseDirectory.ToString, path)
    End Function

    ''' <summary>
    ''' An object of t (or of a class implementing t) built by a constructor taking the value, or
    ''' the item of a serializer or converter of t built that way; Nothing when none takes it.
    ''' </summary>
    Friend Shared Function BuildFrom(t As Type, value As Object, baseDirectory As GenericPathString, depth As Integer) As Object
        If depth > 2 OrElse value Is Nothing Then Return Nothing
        Refresh()
        Dim classes As New List(Of Type)
        If t.IsClass AndAlso Not t.IsAbstract Then
            classes.Add(t)
        ElseIf t.IsInterface OrElse t.IsAbstract Then
            classes.AddRange(ConcreteClasses(t).OrderBy(Function(c) If(c.Namespace = t.Namespace, 0, 1)))
        End If
        Dim helpers = _Serializers.Where(Function(s) t.IsAssignableFrom(CustomSerializerItemType(s))).
                      Concat(_AllTypes.Where(Function(c) c.IsClass AndAlso Not c.IsAbstract AndAlso ConverterItemType(c) IsNot Nothing AndAlso t.IsAssignableFrom(ConverterItemType(c)))).
                      OrderBy(Function(s) If(s.Namespace = t.Namespace, 0, 1)).ToList
        ' The converters and serializers made for t first, then its own classes, then obsolete
        ' serializers (kept to read old texts); for each, exact parameter types before conversions.
        Dim candidates = helpers.Where(Function(h) Not IsObsolete(h)).Concat(classes).Concat(helpers.Where(AddressOf IsObsolete)).ToList
        ' A class made from exactly this kind of object (CmdAction from a CmdStatement) comes before
        ' the converters taking any statement.
        If Not IsScalar(value.GetType) Then candidates = candidates.OrderBy(Function(c) If(c.GetConstructors.Any(Function(x) x.GetParameters.Length = 1 AndAlso x.GetParameters(0).ParameterType Is value.GetType), 0, 1)).ToList
        ' An address with a protocol (s3://, github://) is read as a path first: its protocol chooses the location.
        Dim isAddress = TypeOf value Is String AndAlso New GenericPathString(CStr(value)).Protocol IsNot Nothing
        For Each c In candidates
            For pass As Integer = 0 To 1
                ' Constructors taking a plain value (text, file...) before those taking objects, and
                ' among these the one taking exactly this kind of object (GridAction from a GridStatement).
                For Each ctor In c.GetConstructors.Where(Function(x) x.GetParameters.Length = 1 OrElse
                                                             (x.GetParameters.Length > 1 AndAlso x.GetParameters.Skip(1).All(Function(p) p.IsOptional))).
                                                   OrderBy(Function(x) If(isAddress AndAlso x.GetParameters(0).ParameterType Is GetType(GenericPathString), -1, If(IsScalar(x.GetParameters(0).ParameterType), 0, 1))).
                                                   ThenBy(Function(x) If(x.GetParameters(0).ParameterType Is value.GetType, 0, 1))
                    Dim pt = ctor.GetParameters(0).ParameterType
                    Dim arg As Object = Nothing
                    If pass = 0 Then
                        If Not pt.IsInstanceOfType(value) Then Continue For
                        arg = value
                    Else
                        If pt.IsInstanceOfType(value) OrElse pt Is GetType(Object) Then Continue For
                        Try
                            If IsScalar(pt) OrElse IsLanguageType(pt) Then
                                arg = ConvertValue(value, pt, baseDirectory)
                            Else
                                arg = BuildFrom(pt, value, baseDirectory, depth + 1)
                            End If
                        Catch ex As Exception
                            Continue For
                        End Try
                        If arg Is Nothing Then Continue For
                    End If
                    Dim args As Object() = {arg}.Concat(ctor.GetParameters.Skip(1).Select(Function(p) p.DefaultValue)).ToArray
                    Dim obj As Object
                    Try
                        obj = ctor.Invoke(args)
                    Catch ex As TargetInvocationException
                        Continue For
                    End Try
                    If TypeOf obj Is IFileSystemSerializer AndAlso baseDirectory IsNot Nothing Then DirectCast(obj, IFileSystemSerializer).BaseDirectory = baseDirectory
                    Dim result As Object = obj
                    If Not t.IsInstanceOfType(obj) Then
                        Try
                            If TypeOf obj Is IDeserializer Then
                                result = DirectCast(obj, IDeserializer).Deserialize
                            ElseIf ConverterItemType(c) IsNot Nothing Then
                                result = c.GetProperty("Convert").GetValue(obj)
                            Else
                                result = c.GetProperties.First(Function(p) p.Name = "Item").GetValue(obj)
                            End If
                        Catch ex As Exception
                            Continue For
                        End Try
                    End If
                    If result IsNot Nothing AndAlso t.IsInstanceOfType(result) Then Return result
                Next
            Next
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' The expression of a SydadexSql text.
    ''' </summary>
    Private Shared Function ToExpression(text As String) As IExpression
        Return Global.Sydadex.Sql.ExtensionesDeString.ToExpression(text)
    End Function

#End Region

End Class
End Namespace
