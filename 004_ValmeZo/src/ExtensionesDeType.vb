' Extension functions on Type, SqlDbType and String that classify .NET and SQL Server data types,
' convert between the two families, and choose display formats, parameter kinds and generic type
' names from that classification. The IsNumericType, IsDate and IsNumericWithoutDecimalsType
' predicates feed ToDbTypeName, DefaultStringFormat, GetGenericName and ToParameterDataType, so
' changing a predicate changes every mapping built on it. The Type predicates unwrap Nullable(Of
' T) recursively. The other members look up constructors, methods and properties by reflection,
' and two of them pass their lookups through GetOnce with a string key built from their arguments.
' Several mappings throw NotImplementedException for types they do not list instead of returning a
' default.
Imports System.Reflection
Imports System.Runtime.CompilerServices
Imports Crono.Sql

<System.Runtime.CompilerServices.Extension>
Public Module ExtensionesDeType
    <System.Runtime.CompilerServices.Extension>
    Public Function IsNumericType(tipo As Type) As Boolean
        ' Nothing returns False instead of throwing, so GetGenericName and ToParameterDataType can
        ' pass a Nothing type straight through.
        If tipo Is Nothing Then Return False

        Select Case Type.GetTypeCode(tipo)
            ' Decimal, Double and Single count as numeric, but Char, Boolean and DateTime do not.
            Case TypeCode.Byte, TypeCode.Decimal, TypeCode.Double, TypeCode.Int16, TypeCode.Int32, TypeCode.Int64, TypeCode.SByte, TypeCode.Single, TypeCode.UInt16, TypeCode.UInt32, TypeCode.UInt64
                Return True
            Case TypeCode.Object
                ' Nullable(Of T) reports TypeCode.Object, so the underlying type is tested
                ' instead: Nullable(Of Decimal) unwraps to Decimal and gives True. Any other
                ' Object type gives False.
                If tipo.IsGenericType AndAlso (tipo.GetGenericTypeDefinition() Is GetType(Nullable(Of ))) Then
                    Return IsNumericType(Nullable.GetUnderlyingType(tipo))
                End If

                Return False
            Case Else
                Return False
        End Select
    End Function

    <System.Runtime.CompilerServices.Extension>
    Public Function IsNumericType(tipo As SqlDbType) As Boolean
        ' Unlike the Type overload, where Boolean is not numeric, Bit counts as numeric here, so
        ' ToDbTypeName maps Bit to "number".
        Return {System.Data.SqlDbType.BigInt, System.Data.SqlDbType.Bit, System.Data.SqlDbType.Decimal, System.Data.SqlDbType.Float, System.Data.SqlDbType.Int, System.Data.SqlDbType.Money, System.Data.SqlDbType.Real, System.Data.SqlDbType.SmallInt, System.Data.SqlDbType.SmallMoney, System.Data.SqlDbType.TinyInt}.Contains(tipo)
    End Function

    <System.Runtime.CompilerServices.Extension>
    Public Function IsType(Of T)(tipo As Type) As Boolean
        ' The comparison is by exact identity, so a derived type or Nullable(Of T) does not match
        ' T.
        Return tipo Is GetType(T)
    End Function

    <System.Runtime.CompilerServices.Extension>
    Public Function IsDate(tipo As SqlDbType) As Boolean
        ' Time is included, so ToDbTypeName reports a Time column as "datetime".
        Return New SqlDbType() {System.Data.SqlDbType.Date, System.Data.SqlDbType.DateTime, System.Data.SqlDbType.DateTime2, System.Data.SqlDbType.DateTimeOffset, System.Data.SqlDbType.SmallDateTime, System.Data.SqlDbType.Time}.Contains(tipo)
    End Function

    <System.Runtime.CompilerServices.Extension>
    Public Function IsBoolean(tipo As SqlDbType) As Boolean
        Return System.Data.SqlDbType.Bit = tipo
    End Function

    <System.Runtime.CompilerServices.Extension>
    Public Function IsString(tipo As SqlDbType) As Boolean
        Return New SqlDbType() {System.Data.SqlDbType.NText, System.Data.SqlDbType.NVarChar, System.Data.SqlDbType.Char, System.Data.SqlDbType.NChar, System.Data.SqlDbType.Text, System.Data.SqlDbType.VarChar}.Contains(tipo)
    End Function

    <System.Runtime.CompilerServices.Extension>
    Public Function ToSqlDbDatatype(datatype As String) As SqlDbType
        ' The suffix is matched case-insensitively and the last six characters (" ARRAY") are
        ' removed before recursing, so "int ARRAY" is resolved as "int".
        If datatype.ToUpper.EndsWith(" ARRAY") Then
            Return ToSqlDbDatatype(datatype.Left(datatype.Length - 6))
        Else
            ' Any size or precision is dropped, so "decimal(18,2)" becomes "decimal" and
            ' "nvarchar(max)" becomes "nvarchar".
            Dim datatype2 As String = datatype.Split("(").First()
            ' SqlDbType has no Numeric member, so "numeric" is renamed to Decimal's name before
            ' parsing.
            If datatype2 = "numeric" Then datatype2 = "decimal"
            ' NVarChar is passed as the fallback argument for names that ToEnum cannot parse.
            Return datatype2.ToEnum(Of SqlDbType)(System.Data.SqlDbType.NVarChar)
        End If
    End Function

    <System.Runtime.CompilerServices.Extension>
    Public Function ToVbName(t As Type) As String
        ' Integer and Date are special-cased because their VB keywords differ from the CLR names
        ' Int32 and DateTime.
        If t Is GetType(Integer) Then
            Return "Integer"
        Else

            If t Is GetType(Date) Then
                Return "Date"
            Else
                ' Everything up to the last dot is dropped, so System.Decimal gives "Decimal".
                Return t.ToString.Split(".").Last()
            End If
        End If
    End Function

    <System.Runtime.CompilerServices.Extension>
    Public Function ToVbName(SqlDbType As SqlDbType) As String
        ' The name comes from ToNetType, so any SqlDbType that ToNetType rejects throws here as
        ' well.
        Return ToNetType(SqlDbType).ToVbName()
    End Function

    <System.Runtime.CompilerServices.Extension>
    Public Function ToNetType(SqlDbType As SqlDbType) As Type
        ' Type families are matched as substrings of the lowercased enum name: "char" covers Char,
        ' NChar, VarChar and NVarChar. Text and NText contain no "char" and reach the throw.
        Dim dataType As String = SqlDbType.ToString.ToLower()

        If dataType.Contains("char") Then
            Return GetType(String)
        Else If SqlDbType = SqlDbType.BigInt Then
            Return GetType(Long)
        Else If dataType.Contains("int") Then
            Return GetType(Int32)
        Else If SqlDbType = SqlDbType.Decimal Then
            Return GetType(Double)
        Else If SqlDbType = SqlDbType.Float Then
            Return GetType(Double)
        Else If SqlDbType = SqlDbType.Bit Then
            Return GetType(Boolean)
        Else If SqlDbType = SqlDbType.Date Then
            Return GetType(Date)
        Else If SqlDbType = SqlDbType.DateTime Then
            Return GetType(Date)
        Else If SqlDbType = SqlDbType.DateTimeOffset Then
            Return GetType(DateTimeOffset)
        Else If SqlDbType = SqlDbType.DateTime2 Then
            Return GetType(Date)
        Else
            ' Money, Real, SmallDateTime, Time, the binary types and the remaining types all end
            ' here.
            Throw New NotImplementedException($"Tipo no contemplado: {dataType}".NoTranslate())
        End If
    End Function

    <System.Runtime.CompilerServices.Extension>
    Public Function ToDbTypeName(SqlDbType As SqlDbType) As String
        ' The numeric check comes first, so Bit gives "number". Strings, binary and every other
        ' unlisted type give "text".
        If SqlDbType.IsNumericType() Then
            Return "number"
        Else If SqlDbType.IsDate() Then
            Return "datetime"
        Else
            Return "text"
        End If
    End Function

    <System.Runtime.CompilerServices.Extension>
    Public Function SqlDbType(netType As Type) As SqlDbType
        ' Each case compares exact Type objects, so Nullable(Of Integer), Single, Char and derived
        ' types match no case and reach the throw.
        Select Case netType
            Case GetType(DBNull)
                ' DBNull has no column type of its own and is given BigInt.
                Return SqlDbType.BigInt
            Case GetType(String)
                Return SqlDbType.NVarChar
            Case GetType(Char())
                Return SqlDbType.NVarChar
            Case GetType(Integer)
                Return SqlDbType.Int
            Case GetType(Int32)
                Return SqlDbType.Int
            Case GetType(UInteger)
                ' Unsigned types are widened to the next signed SQL type that holds their range:
                ' UInt16 to Int and UInt32 to BigInt. UInt64 goes to Float because even BigInt
                ' cannot hold all of its values.
                Return SqlDbType.BigInt
            Case GetType(UInt16)
                Return SqlDbType.Int
            Case GetType(Int16)
                Return SqlDbType.SmallInt
            Case GetType(UInt64)
                Return SqlDbType.Float
            Case GetType(Long)
                Return SqlDbType.BigInt
            Case GetType(Byte())
                Return SqlDbType.VarBinary
            Case GetType(DateTime)
                Return SqlDbType.DateTime2
            Case GetType(DateTimeOffset)
                Return SqlDbType.DateTimeOffset
            Case GetType(Decimal)
                Return SqlDbType.Decimal
            Case GetType(Double)
                Return SqlDbType.Float
            Case GetType(SByte)
                Return SqlDbType.SmallInt
            Case GetType(Byte)
                Return SqlDbType.TinyInt
            Case GetType(TimeSpan)
                Return SqlDbType.Time
            Case GetType(Boolean)
                Return SqlDbType.Bit
        End Select

        ' A Nothing argument matches no case and also arrives here. The null-conditional ToString
        ' keeps the message formatting from failing.
        Throw New NotImplementedException(String.Format(Language.Literals.UnsupportedDataTypeColonParameter, netType?.ToString))
    End Function

    <System.Runtime.CompilerServices.Extension>
    Public Function IsNumericWithoutDecimalsType(tipo As Type) As Boolean
        If tipo Is Nothing Then Return False

        Select Case Type.GetTypeCode(tipo)
            ' This is the IsNumericType list without Decimal, Double and Single.
            Case TypeCode.Byte, TypeCode.Int16, TypeCode.Int32, TypeCode.Int64, TypeCode.SByte, TypeCode.UInt16, TypeCode.UInt32, TypeCode.UInt64
                Return True
            Case TypeCode.Object
                If tipo.IsGenericType AndAlso (tipo.GetGenericTypeDefinition() Is GetType(Nullable(Of ))) Then
                    Return IsNumericWithoutDecimalsType(Nullable.GetUnderlyingType(tipo))
                End If

                Return False
            Case Else
                Return False
        End Select
    End Function

    ''' <summary>
    ''' Formato por defecto para mostrar los objetos del tipo
    ''' </summary>
    <System.Runtime.CompilerServices.Extension>
    Public Function DefaultStringFormat(type As Type) As String
        If Not type Is Nothing Then
            ' Integer types must be tested before IsNumericType, because every integer type also
            ' passes that test: Int32 gives "N0", Decimal gives "N2", and Nullable(Of Long) gives
            ' "N0" through unwrapping.
            If type.IsNumericWithoutDecimalsType() Then Return "N0"
            If type.IsNumericType() Then Return "N2"
            ' Only the exact Date type gets "d". Nullable(Of Date) falls through to the empty
            ' string.
            If type Is GetType(Date) Then Return "d"
        End If
        Return String.Empty
    End Function

    <System.Runtime.CompilerServices.Extension>
    Public Function CronoProperties(t As Type) As IEnumerable(Of PropertyInfo)
        ' If SerializationType yields Nothing, the null-conditional produces Nothing and
        ' EmptyIfNull gives an empty sequence. GetSetMethod() without arguments returns only
        ' public setters, so read-only properties and properties with non-public setters are
        ' excluded.
        Return (Sql.ExtensionesDeType.SerializationType(t)?.GetAllProperties).EmptyIfNull().Where(Function(p) p.GetSetMethod() IsNot Nothing AndAlso p.MaybeSerializable)
    End Function

    ''' <summary>
    ''' Devuelve aquellos tipos que se pueden utilizar 
    ''' para instanciar objetos del tipo
    ''' </summary>
    <System.Runtime.CompilerServices.Extension>
    Public Function CreatorClasses(tipo As Type) As IEnumerable(Of Type)
        If tipo Is Nothing Then Return {}
        ' And evaluates both sides here. A class with an Sdl, or String, is its own only creator.
        If tipo.HasSdl And tipo.IsClass Then Return {tipo}
        If tipo Is GetType(String) Then Return {tipo}

        ' Otherwise every known class is scanned for concrete, non-anonymous, serializable types
        ' that inherit or implement tipo. ToList fixes the result, so the scan is not repeated
        ' each time the caller enumerates it.
        Return Sql.CurrentDomain.AllClasses.
                    Where(Function(t) Not t.IsAbstract).
                    Where(Function(t) Not t.IsAnonymousType).
                    Where(Function(t) t.IsCronoSerializable AndAlso t.InheritsOrImplements(tipo)).ToList
    End Function

    <System.Runtime.CompilerServices.Extension>
    Public Function DisplayNameForObject(t As Type, obj As Object) As String
        ' Generic enumerable types always give an empty string, even when obj is set.
        If obj Is Nothing OrElse t.IsGenericEnumerableType Then Return String.Empty

        ' The checks run in order, so a data source is labelled before the Boolean and Sdl cases
        ' are tried. An Sdl type shows the type's SdlName, not anything read from obj.
        If TypeOf obj Is IDataSource Then
            Return "DATA SOURCE"

        ElseIf TypeOf obj Is Boolean Then
            Return CBool(obj).cronoSerialize()

        ElseIf t.HasSdl() Then
            Return t.SdlName

        Else
            Return obj?.ToString()
        End If
    End Function

    ''' <summary>
    ''' Invoca el constructor del tipo con los parámetros indicados
    ''' </summary>
    <System.Runtime.CompilerServices.Extension>
    Public Function InvokeConstructor(t As Type, ParamArray parameters As Object()) As Object
        ' With no arguments a public parameterless constructor is required. If there is none,
        ' GetConstructor returns Nothing and the Invoke call fails.
        If parameters.Count = 0 Then
            Return t.GetConstructor(New Type() {}).Invoke(New Object() {})
        End If

        Dim constructors As ConstructorInfo() = t.GetConstructors()
        For Each constructor As ConstructorInfo In constructors
            Dim ctorParams As ParameterInfo() = constructor.GetParameters()
            Dim allParamsMatch As Boolean = True

            ' Only the exact count is compared, so constructors with optional parameters are not
            ' matched when fewer arguments are passed.
            If ctorParams.Count = parameters.Count Then
                For i As Integer = 0 To ctorParams.Count - 1
                    ' A parameter matches if it is assignable from the argument's runtime
                    ' type, or the argument is Nothing, or both parameter and argument are value types.
                    ' The first constructor in GetConstructors order that has the same count
                    ' and matches this way is invoked.
                    allParamsMatch = allParamsMatch AndAlso (ctorParams(i).ParameterType.IsAssignableFrom(If(parameters(i)?.GetType(), Nothing)) OrElse
                        parameters(i) Is Nothing OrElse (ctorParams(i).ParameterType.IsValueType AndAlso parameters(i).GetType().IsValueType))
                    If Not allParamsMatch Then Exit For
                Next
            Else
                allParamsMatch = False
            End If

            If allParamsMatch Then Return constructor.Invoke(parameters)
        Next

        ' Nothing is returned when no public constructor accepted the arguments.
        Return Nothing
    End Function

    <System.Runtime.CompilerServices.Extension>
    Public Function SDLOrName(t As Type) As String
        ' A null or empty SdlName falls back to the CLR Name, which has no namespace.
        If t.SdlName().IsNullOrEmpty() Then Return t.Name
        Return t.SdlName()
    End Function

    <System.Runtime.CompilerServices.Extension>
    Public Function GetGenericName(type As Type) As String
        ' Or evaluates both sides, but neither side dereferences type, so Nothing is safe here.
        ' Nothing and DBNull give "NULL".
        If type Is Nothing Or type Is GetType(DBNull) Then Return "NULL"
        If type.isNumericType() Then Return "number"
        ' Nullable numeric types give "number" through IsNumericType, but only the exact Date type
        ' gives "date". Boolean ends as "text".
        If type Is GetType(Date) Then Return "date"

        Return "text"
    End Function

    <System.Runtime.CompilerServices.Extension>
    Public Function ToParameterDataType(type As Type) As ParametersDataType
        ' A Nothing type fails every test and gives String, as do Nullable(Of Date) and
        ' Nullable(Of Boolean).
        If type.IsNumericType() Then
            Return ParametersDataType.Numeric
        Else If type Is GetType(Date) Then
            Return ParametersDataType.Date
        Else If type Is GetType(Boolean) Then
            Return ParametersDataType.Boolean
        Else
            Return ParametersDataType.String
        End If
    End Function

    <System.Runtime.CompilerServices.Extension>
    Public Function GetMethodsWithAttribute(Of T As Attribute)(tipo As Type) As IEnumerable(Of MethodInfo)
        ' GetMethods returns only public methods, both instance and static, including inherited
        ' ones.
        Dim methods As MethodInfo() = tipo.GetMethods()

        Return methods.Where(Function(m) m.HasAttribute(Of T))
    End Function

    <System.Runtime.CompilerServices.Extension>
    Public Function GetMethodWithAttribute(Of T As Attribute)(tipo As Type) As MethodInfo
        Dim aux As List(Of MethodInfo) = tipo.GetMethodsWithAttribute(Of T)().ToList()

        ' No match gives Nothing, one match gives that method, and two or more throw.
        If aux.Count <= 1 Then
            Return aux.SingleOrDefault()
        Else
            Throw New NotImplementedException(String.Format(Language.Literals.MultipleMethodsWithSameAttributeExceptionMessage, GetType(T).ToString()))
        End If
    End Function

    <System.Runtime.CompilerServices.Extension>
    Public Function InitializationMethod(tipo As Type) As MethodInfo
        Dim method As MethodInfo = tipo.GetMethodWithAttribute(Of InitializeAttribute)()
        ' A method carrying the attribute must be static. When no method has the attribute,
        ' Nothing is returned without an error.
        If method IsNot Nothing AndAlso Not method.IsStatic Then
            Throw New NotImplementedException(String.Format(Language.Literals.InitializationMethodNotStaticExceptionMessage, method.Name, tipo.ToString()))
        Else
            Return method
        End If
    End Function

    <System.Runtime.CompilerServices.Extension>
    Public Function GetPropertiesWithAttribute(Of T As Attribute)(tipo As Type) As IEnumerable(Of PropertyInfo)
        Dim props As PropertyInfo() = tipo.GetProperties()

        Return props.Where(Function(p) p.HasAttribute(Of T))
    End Function

    <System.Runtime.CompilerServices.Extension>
    Public Function GetPropertyWithAttribute(Of T As Attribute)(tipo As Type) As PropertyInfo
        ' SingleOrDefault throws InvalidOperationException when two properties carry the
        ' attribute, unlike the formatted message in GetMethodWithAttribute.
        Return tipo.GetPropertiesWithAttribute(Of T)().SingleOrDefault()
    End Function

    <System.Runtime.CompilerServices.Extension>
    Public Function GetValueStaticProperty(t As Type, name As String) As Object
        ' The target is Nothing, so the named property must be static; an instance property would
        ' throw on GetValue.
        Return t.GetPropertyByName(name).GetValue(Nothing)
    End Function

    <System.Runtime.CompilerServices.Extension>
    Public Function ConcreteTypeWithMark(tipo As Type, mark As Object) As Type
        ' Each concrete type is paired with its mark attribute. Types without the attribute have a
        ' Nothing att, which If turns into no match. SingleOrDefault returns Nothing when no type
        ' carries the mark and throws when two types share it.
        Return tipo.ConcreteTypes().
            Select(Function(candidate) New With {.candidate = candidate, .att = candidate.GetAttribute(Of MarkAttributeAttribute)()}).
            Where(Function(a) If(a.att?.Mark.Equals(mark), False)).
            Select(Function(a) a.candidate).
            SingleOrDefault()
    End Function

    ''' <summary>
    ''' Devuelve la lista de tipos que implementan una determinada interface genérica
    ''' </summary>
    <System.Runtime.CompilerServices.Extension>
    Public Function GetGenericInterfaceImplementations(tipo As Type, genericInterfaceType As Type) As IEnumerable(Of Type)
        ' The key includes the interface's FullName, so lookups for different generic definitions
        ' on the same type are kept apart.
        Return tipo.GetOnce(Function()
                                Dim interfaces As New List(Of Type)
                                For Each i As Type In tipo.GetInterfaces()
                                    ' genericInterfaceType must be an open definition. For
                                    ' example, GetType(IComparable(Of )) on a type that implements
                                    ' IComparable(Of Integer) and IComparable(Of String) returns
                                    ' both. A closed type such as IComparable(Of Integer) never
                                    ' equals a definition and gives an empty list.
                                    If i.IsGenericType AndAlso i.GetGenericTypeDefinition() Is genericInterfaceType Then
                                        interfaces.Add(i)
                                    End If
                                Next

                                Return interfaces
                            End Function, $"GetGenericInterfaceImplementations({genericInterfaceType.FullName})")
    End Function

    ''' <summary>
    ''' Permite invocar un método de extensión
    ''' </summary>
    ''' <param name="tipo">El tipo donde está definida la extensión</param>
    ''' <param name="methodName">El nombre de la extensión</param>
    <System.Runtime.CompilerServices.Extension>
    Public Function InvokeExtensionMethod(Of T)(tipo As Type, methodName As String, params As Object(), Optional genericType As Type = Nothing) As T
        ' The GetOnce key holds only methodName, so one lookup serves every genericType.
        ' MakeGenericMethod is applied afterwards on each call. Type.GetMethod(name) throws
        ' AmbiguousMatchException when the name is overloaded.
        Dim method As MethodInfo = tipo.GetOnce(Function() tipo.GetMethod(methodName), $"InvokeExtensionMethod({methodName})")
        If genericType IsNot Nothing Then
            method = method.MakeGenericMethod(genericType)
        End If

        ' The method is invoked with no target, as a static method. params is passed positionally,
        ' so for an extension method params(0) is the object being extended.
        Return method.Invoke(Nothing, params)
    End Function

    <Extension>
    Public Function GetMethod(Of T)(methodType As Type, params As IEnumerable(Of Type)) As MethodInfo
        ' T is the return type, and params must list the parameter types exactly and in order.
        Return GetMethod(methodType, GetType(T), params, False)
    End Function

    <Extension>
    Public Function GetStaticMethod(Of T)(methodType As Type, params As IEnumerable(Of Type)) As MethodInfo
        Return GetMethod(methodType, GetType(T), params, True)
    End Function

    ''' <summary>
    ''' This returns the first public method whose return type, static flag and ordered parameter
    ''' types all match exactly, and Nothing when none does. For example, GetStaticMethod(Of
    ''' String)({GetType(Integer)}) finds a Shared function taking an Integer and returning a
    ''' String, but not one that takes a Long.
    ''' </summary>
    Private Function GetMethod(methodType As Type, returnType As Type, params As IEnumerable(Of Type), staticFunction As Boolean) As MethodInfo
        For Each aMethod In methodType.GetMethods()
            If aMethod.ReturnType Is returnType Then
                If aMethod.IsStatic = staticFunction Then
                    If aMethod.GetParameters().Select(Function(param) param.ParameterType).ToList().SequenceEqual(params) Then
                        Return aMethod
                    End If
                End If

            End If
        Next

        Return Nothing
    End Function

    <Extension>
    Public Function GetVoidMethod(methodType As Type, params As IEnumerable(Of Type)) As MethodInfo
        ' GetType(Void) matches Subs, and only instance Subs qualify, because staticFunction is
        ' False.
        Return GetMethod(methodType, GetType(Void), params, False)
    End Function

    <Extension>
    Public Function GetVoidMethod(methodType As Type, singleParam As Type) As MethodInfo
        ' The single type is wrapped in a one-element array, so only methods with exactly one
        ' parameter of that exact type match.
        Return methodType.GetVoidMethod({singleParam})
    End Function

    <Extension()>
    Function AssemblyVersion(t As Type) As Version
        ' This is the version of the assembly that defines t, not the assembly of the caller.
        Return t.Assembly.GetName().Version
    End Function

    <System.Obsolete("Mover a sql")>
    <Extension()>
    Public Function JsonSchema(t As Type) As String
        Dim jso As New JsonSchema(t)
        Return jso.GetSchema()
    End Function

    <System.Obsolete("Mover a sql")>
    <Extension()>
    Function LanguageInterface(t As Type, lang As GeneratorLanguages) As String
        ' The generator is chosen from lang and produces the class definition of t.
        Return LanguageGenerator.Create(lang).GetClassDefinition(t)
    End Function

    ''' <summary>
    ''' Devuelve la interface Typescript de la clase indicada
    ''' </summary>
    <Extension()>
    <System.Obsolete("Mover a sql")>
    Function TypeScriptInterface(t As Type) As String
        ' This is LanguageInterface with the language fixed to TypeScript.
        Return LanguageInterface(t, GeneratorLanguages.TypeScript)
    End Function

End Module
