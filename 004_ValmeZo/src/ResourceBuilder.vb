' Extracts files embedded in the assembly's "<name>.g.resources" manifest resource. The list of
' files comes from the "resources/resources.dic" entry, deserialized into ResourceEntry items.
' CopyTo then writes each item's bytes under a target directory. Every member opens its own
' ResourceReader.
Imports System.IO
Imports System.Reflection
Imports System.Resources
Imports Sydadex.Sql

Friend Class ResourceBuilder

    Public Const ResourcesEntriesName As String = "resources/resources.dic"

    Public ReadOnly Property Assembly As Assembly

    Public Sub New(ByVal assembly As Assembly)
        Me._Assembly = assembly
    End Sub

    ''' <summary>
    ''' ToList materializes the keys before the Using block disposes the reader, so the enumeration
    ''' does not run against a closed reader.
    ''' </summary>
    Public ReadOnly Property ResourcesNames As IEnumerable(Of String)
        Get
            Using reader = ResourceReader()
                Return reader.OfType(Of DictionaryEntry).Select(Function(r) New With {.r = r, .key = CStr(r.Key)}).Where(Function(a) a.key.StartsWith("resources/")).Select(Function(a) a.key).ToList
            End Using
        End Get
    End Property

    ''' <summary>
    ''' An assembly without the manifest entry yields an empty array.
    ''' </summary>
    Public Function Entries() As IEnumerable(Of ResourceEntry)
        If Me.ResourcesNames.Contains(ResourcesEntriesName) Then
            Return Me.ReadResource(ResourcesEntriesName).ReadString.SydadexDeserializeList(Of ResourceEntry)
        End If
        Return {}
    End Function

    Public Sub CopyTo(ByVal dir As DirectoryInfo)
        For Each entry In Me.Entries
            Me.CopyTo(dir.Combine(entry.Path), entry)
        Next
    End Sub

    ''' <summary>
    ''' The parent directory is created first so that the write has somewhere to go.
    ''' </summary>
    Friend Sub CopyTo(ByVal out As FileInfo, ByVal entry As ResourceEntry)
        out.Directory.CreateIfNotExists
        Using s = Me.ReadResource(entry.ResourceName)
            out.WriteBinaryStream(s)
        End Using
    End Sub

    Private Function ResourceReader() As ResourceReader
        Dim resource = $"{Me.Assembly.GetName.Name}.g.resources"
        Return New ResourceReader(Me.Assembly.GetManifestResourceStream(resource))
    End Function

    ''' <summary>
    ''' Skips the first 4 bytes of the stored data. For example, 10 bytes of data give a 6-byte
    ''' stream starting at offset 4. The caller owns the returned stream.
    ''' </summary>
    Public Function ReadResource(ByVal resourceName As String) As MemoryStream
        Dim data As Byte() = Nothing
        Using r = ResourceReader()
            r.GetResourceData(resourceName, Nothing, data)
            Dim start% = 4
            Return New MemoryStream(data, start, data.Length - start)
        End Using
    End Function

End Class
