Imports System.IO
Imports System.Reflection

Public Class Ensamblado
    Public ReadOnly Name As String
    Public ReadOnly Version As String
    Public ReadOnly Culture As String

    Private ReadOnly AssemblyName As AssemblyName
    ''' <summary>
    ''' Cache for the loaded assembly: set at once by the Assembly constructor, or filled on first
    ''' use by the private Assembly function.
    ''' </summary>
    Private _Assembly As Assembly

    Public Sub New(ass As Assembly)
        Me.New(ass.GetName)
        Me._Assembly = ass
    End Sub

    Public Sub New(assName As AssemblyName)
        Me.AssemblyName = assName
        Me.Name = assName.Name
        Me.Version = assName.Version.ToString
        ' An empty culture name is reported as "neutral".
        Me.Culture = If(assName.CultureName.Length > 0, assName.CultureName, "neutral")
    End Sub

    Private Function Assembly() As Assembly
        If Me._Assembly Is Nothing Then
            ' A wrapper built from an AssemblyName loads its assembly here, on first access only;
            ' later calls reuse the cached instance.
            Me._Assembly = System.Reflection.Assembly.Load(Me.AssemblyName)
        End If
        Return Me._Assembly
    End Function

    Public ReadOnly Property Location As String
        Get
            Return Me.Assembly.Location
        End Get
    End Property


    Public ReadOnly Property DirectoryName As String
        Get
            Dim fi As New FileInfo(Me.Location)
            Return fi.DirectoryName
        End Get
    End Property


    Public ReadOnly Property IsLocal As Boolean
        Get
            Dim local As New Ensamblado(System.Reflection.Assembly.GetExecutingAssembly)
            ' The directories are compared case-insensitively, against the folder of the assembly
            ' that holds this code.
            Return Me.DirectoryName.ToUpperInvariant = local.DirectoryName.ToUpperInvariant
        End Get
    End Property

    Public Shared Function Todos() As IEnumerable(Of Ensamblado)
        Return Todos(System.Reflection.Assembly.GetEntryAssembly)
    End Function

    Public Shared Function Todos(ass As Assembly) As IEnumerable(Of Ensamblado)
        Dim l As New List(Of Ensamblado) From {New Ensamblado(ass)}
        l.AddRange(ass.GetReferencedAssemblies.Select(Function(a) New Ensamblado(a)))
        Return l.OrderBy(Function(e) e.Location).ThenBy(Function(e) e.Name)
    End Function

End Class
