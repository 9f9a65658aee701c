Imports System.Reflection

Namespace Global.Sydadex.Sql

    ''' <summary>
    ''' The running program: its assemblies, user and machine, and the service locator that finds,
    ''' among the product's loaded assemblies, the class that implements an interface (so the core
    ''' can use what the upper parts implement: IMessageBox, IGithub, ITranslate...).
    ''' </summary>
    Public MustInherit Class CurrentDomain
        Implements IStatic

        Private Shared ReadOnly CoreAssembly As Assembly = GetType(CurrentDomain).Assembly
        Private Shared ReadOnly Lock As New Object
        Private Shared ClassesCache As Type()
        Private Shared ClassesCacheAssemblies As Integer = -1
        Private Shared ReferencesLoaded As Boolean

        ''' <summary>
        ''' True while the code runs under a test runner.
        ''' </summary>
        Public Shared ReadOnly Property IsTesting As Boolean
            Get
                Return _IsTesting.Value
            End Get
        End Property
        Private Shared ReadOnly _IsTesting As New Lazy(Of Boolean)(
            Function() AppDomain.CurrentDomain.GetAssemblies().Any(
                Function(a)
                    Dim n = a.GetName().Name
                    Return n.StartsWith("xunit", StringComparison.OrdinalIgnoreCase) OrElse
                           n.StartsWith("testhost", StringComparison.OrdinalIgnoreCase) OrElse
                           n.StartsWith("Microsoft.TestPlatform", StringComparison.OrdinalIgnoreCase) OrElse
                           n.StartsWith("Microsoft.VisualStudio.TestPlatform", StringComparison.OrdinalIgnoreCase)
                End Function))

        ''' <summary>
        ''' The user who runs the program, DOMAIN\user where there is a domain.
        ''' </summary>
        Public Shared ReadOnly Property WindowsUserName As String
            Get
                Dim domain = Environment.UserDomainName
                If String.IsNullOrEmpty(domain) OrElse String.Equals(domain, Environment.MachineName, StringComparison.OrdinalIgnoreCase) Then Return Environment.UserName
                Return $"{domain}\{Environment.UserName}"
            End Get
        End Property

        ''' <summary>
        ''' A number for this machine that stays the same between runs (from its name).
        ''' </summary>
        Public Shared ReadOnly Property MachineId As Integer
            Get
                Dim hash As UInteger = 2166136261UI
                For Each c In Environment.MachineName.ToUpperInvariant()
                    hash = CUInt((CULng(hash Xor AscW(c)) * 16777619UL) And &HFFFFFFFFUL)
                Next
                Return CInt(hash And &H7FFFFFFFUI)
            End Get
        End Property

        ''' <summary>
        ''' The version of the core library.
        ''' </summary>
        Public Shared ReadOnly Property CronoSqlVersion As Version
            Get
                Return CoreAssembly.GetName().Version
            End Get
        End Property

        ''' <summary>
        ''' The assembly of the program (see ValmeZo.EntryAssembly).
        ''' </summary>
        Public Shared ReadOnly Property EntryAssembly As Assembly
            Get
                Return Global.ValmeZo.EntryAssembly.Assembly
            End Get
        End Property

        ''' <summary>
        ''' Every assembly loaded in the process, once the product's own references are loaded too
        ''' (an assembly is loaded by .NET only when first used, and the locator must see them all).
        ''' </summary>
        Public Shared ReadOnly Property LoadedAssemblies As IEnumerable(Of Assembly)
            Get
                LoadProductReferences()
                Return AppDomain.CurrentDomain.GetAssemblies().Where(Function(a) Not a.IsDynamic).ToArray()
            End Get
        End Property

        ''' <summary>
        ''' The core and the assemblies that reference it.
        ''' </summary>
        Public Shared ReadOnly Property ProductAssemblies As IEnumerable(Of Assembly)
            Get
                Return LoadedAssemblies.Where(AddressOf IsProductAssembly).ToArray()
            End Get
        End Property

        Private Shared Function IsProductAssembly(a As Assembly) As Boolean
            If a Is CoreAssembly Then Return True
            Dim coreName = CoreAssembly.GetName().Name
            Return a.GetReferencedAssemblies().Any(Function(r) String.Equals(r.Name, coreName, StringComparison.OrdinalIgnoreCase))
        End Function

        ''' <summary>
        ''' Loads, once, what the product's assemblies reference and is not loaded yet, following
        ''' the references from one product assembly to the next.
        ''' </summary>
        Private Shared Sub LoadProductReferences()
            If ReferencesLoaded Then Return
            SyncLock Lock
                If ReferencesLoaded Then Return
                Dim pending As New Queue(Of Assembly)(AppDomain.CurrentDomain.GetAssemblies().Where(Function(a) Not a.IsDynamic AndAlso IsProductAssembly(a)))
                Dim seen As New HashSet(Of String)(AppDomain.CurrentDomain.GetAssemblies().Select(Function(a) a.GetName().Name), StringComparer.OrdinalIgnoreCase)
                While pending.Count > 0
                    For Each ref In pending.Dequeue().GetReferencedAssemblies()
                        If Not seen.Add(ref.Name) Then Continue For
                        Try
                            Dim loaded = Assembly.Load(ref)
                            If IsProductAssembly(loaded) Then pending.Enqueue(loaded)
                        Catch ex As Exception
                            Diagnostics.Trace.WriteLine($"{ref.Name}: {ex.Message}", NameOf(LoadProductReferences))
                        End Try
                    Next
                End While
                ReferencesLoaded = True
            End SyncLock
        End Sub

        ''' <summary>
        ''' Every class of the product's assemblies, abstract ones included.
        ''' </summary>
        Public Shared ReadOnly Property AllClasses As IEnumerable(Of Type)
            Get
                Dim assemblies = ProductAssemblies.ToArray()
                SyncLock Lock
                    If ClassesCache Is Nothing OrElse ClassesCacheAssemblies <> assemblies.Length Then
                        ClassesCache = assemblies.SelectMany(AddressOf LoadableTypes).Where(Function(t) t.IsClass).ToArray()
                        ClassesCacheAssemblies = assemblies.Length
                    End If
                    Return ClassesCache
                End SyncLock
            End Get
        End Property

        Private Shared Function LoadableTypes(a As Assembly) As IEnumerable(Of Type)
            Try
                Return a.GetTypes()
            Catch ex As ReflectionTypeLoadException
                Return ex.Types.Where(Function(t) t IsNot Nothing)
            End Try
        End Function

        ''' <summary>
        ''' The classes that can be instantiated as the given type: not abstract, not marked
        ''' IStatic (unless the type is an interface they serve: Github, MarkdownConverter...), not
        ''' open generic, and the type itself or derived from it or implementing it.
        ''' </summary>
        Public Shared Function ConcreteTypes(type As Type) As IEnumerable(Of Type)
            If type Is Nothing Then Return Enumerable.Empty(Of Type)
            Dim candidates = AllClasses.Where(Function(t) Not t.IsAbstract AndAlso (type.IsInterface OrElse Not GetType(IStatic).IsAssignableFrom(t)))
            Dim result = candidates.Where(Function(t) Not t.ContainsGenericParameters AndAlso type.IsAssignableFrom(t)).ToList()
            ' A generic class (ExpressionOf(Of T)) serves a constructed type (IExpression(Of String))
            ' once it is built with the same type arguments.
            If type.IsConstructedGenericType AndAlso Not type.ContainsGenericParameters Then
                Dim args = type.GetGenericArguments()
                For Each open In candidates.Where(Function(t) t.IsGenericTypeDefinition AndAlso t.GetGenericArguments().Length = args.Length)
                    Dim closed As Type = Nothing
                    Try
                        closed = open.MakeGenericType(args)
                    Catch ex As ArgumentException
                        ' The arguments break a constraint of the class.
                    End Try
                    If closed IsNot Nothing AndAlso type.IsAssignableFrom(closed) Then result.Add(closed)
                Next
            End If
            Return result
        End Function

        ''' <summary>
        ''' The one concrete class for the type: the type itself when it can be instantiated,
        ''' otherwise the single class of the product that implements it (Nothing when there is
        ''' none; an error when there are several).
        ''' </summary>
        Public Shared Function ConcreteType(type As Type) As Type
            If type Is Nothing Then Return Nothing
            If Not type.IsAbstract AndAlso Not type.IsInterface AndAlso Not type.ContainsGenericParameters Then Return type
            Dim candidates = ConcreteTypes(type)
            If candidates.Count > 1 Then
                ' A class derived from another candidate is the more specific one only when it is
                ' the sole leaf.
                Dim leaves = candidates.Where(Function(c) Not candidates.Any(Function(o) o IsNot c AndAlso c.IsAssignableFrom(o))).ToArray()
                If leaves.Length = 1 Then Return leaves(0)
                Throw New NotExpectedException($"{type.FullName}: {String.Join(", ", candidates.Select(Function(c) c.FullName))}")
            End If
            Return candidates.FirstOrDefault()
        End Function

        ''' <summary>
        ''' An instance of the class of the product that implements I, built with its constructor
        ''' without arguments; Nothing when no loaded assembly implements it.
        ''' </summary>
        Public Shared Function CreateConcreteType(Of I)() As I
            Dim t = ConcreteType(GetType(I))
            If t Is Nothing Then Return Nothing
            Return CType(Activator.CreateInstance(t, nonPublic:=True), I)
        End Function

        ''' <summary>
        ''' The concrete subclasses of T by name: the text of their description attribute (the name
        ''' they have in the documents), or else the class name.
        ''' </summary>
        Public Shared Function CreateStringDictionaryOfSubclasses(Of T)() As StringDictionary(Of Type)
            Dim result As New StringDictionary(Of Type)
            For Each sc In ConcreteTypes(GetType(T))
                Dim desc = sc.GetCustomAttributes(GetType(ComponentModel.DescriptionAttribute), False).Cast(Of ComponentModel.DescriptionAttribute).FirstOrDefault()
                Dim key = If(desc?.Description, sc.Name)
                If Not result.ContainsKey(key) Then result.Add(key, sc)
            Next
            Return result
        End Function

        ''' <summary>
        ''' The class of the product that a document names by its SDL keyword.
        ''' </summary>
        Public Shared Function DeserializationSdlType(sdlClass As String) As Type
            If String.IsNullOrWhiteSpace(sdlClass) Then Return Nothing
            Return AllClasses.Concat(ProductAssemblies.SelectMany(AddressOf LoadableTypes).Where(Function(t) t.IsInterface)).
                              FirstOrDefault(Function(t) t.HasSdl AndAlso String.Equals(t.SdlName, sdlClass.Trim, StringComparison.OrdinalIgnoreCase))
        End Function

    End Class

End Namespace
