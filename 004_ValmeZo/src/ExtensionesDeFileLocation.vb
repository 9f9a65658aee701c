' Extension methods over the file-location abstractions that read and write whole files, a
' front-matter header at the top of a file, and objects stored in that header. Text writes go
' through WriteText, which either hands the text to a writable location or encodes it as UTF-8
' with a byte order mark and calls WriteBytes. Header edits are read-modify-write:
' SydadexXmlHeader parses the header from YamlHeader into an ExpressionDictionary, callers change
' it, and WriteHeader rewrites the file as a new header followed by the old body with its header
' removed. The Try-prefixed variants run the plain ones through a catch or the Try helper, with
' Nothing as the fallback.
Imports System.IO
Imports System.Text
Imports System.Xml.Linq
Imports Sydadex.Sql

Public Module ExtensionesDeFileLocation

    <System.Runtime.CompilerServices.Extension()>
    Public Sub LockFileIfIsLocal(location As IReadableFileLocation)
        ' Only a FileLocation has a local File to lock, so any other location is left alone.
        If TypeOf location Is FileLocation Then
            LockFile(location.Cast(Of FileLocation)().File)
        End If
    End Sub

    <System.Runtime.CompilerServices.Extension()>
    Public Sub UnLockFileIfIsLocal(location As IReadableFileLocation)
        ' Uses the same type test as LockFileIfIsLocal, so only locations that could have been
        ' locked are unlocked.
        If TypeOf location Is FileLocation Then
            UnLockFile(location.Cast(Of FileLocation)().File)
        End If
    End Sub

    ''' <summary>
    ''' Whether the location may not be written: a writable location or a local file says so
    ''' itself; any other file location can be written.
    ''' </summary>
    <System.Runtime.CompilerServices.Extension()>
    Public Function IsReadOnly(location As IFileLocation) As Boolean
        ' The writable interface is tested first, so a FileLocation that also implements it takes
        ' its answer from the interface.
        If TypeOf location Is IFileLocationFileWritable Then Return DirectCast(location, IFileLocationFileWritable).IsReadOnly
        If TypeOf location Is FileLocation Then Return DirectCast(location, FileLocation).IsReadOnly
        Return False
    End Function

    <System.Runtime.CompilerServices.Extension()>
    Public Function FileExtension(location As IReadableFileLocation) As FileExtensions
        Return location.FileName.GetFileExtensionFromFileName
    End Function

    <System.Runtime.CompilerServices.Extension()>
    Public Function FileNameWithoutExtension(location As IReadableFileLocation) As String
        ' Only the last dot-separated part is dropped. For example, "report.v2.rep" splits into
        ' three items and the first two are joined into "report.v2". A name with no dot gives one
        ' item and is returned whole.
        Dim items As String() = location.FileName.Split(".", StringSplitOptions.None)
        If items.Count < 2 Then Return location.FileName
        Return String.Join(".", items.Take(items.Count - 1))
    End Function

    <System.Runtime.CompilerServices.Extension()>
    Public Function Extension(location As IReadableFileLocation) As String
        ' The text after the last dot, with a dot in front: "data.rep" gives ".rep". A name with
        ' no dot gives "." followed by the whole name, so "README" gives ".README".
        Return "." & location.FileName.Split(".", StringSplitOptions.None).LastOrDefault()
    End Function

    <System.Runtime.CompilerServices.Extension()>
    Public Function TryReadAllText(location As IReadableFileLocation) As String
        Try
            Return ReadAllText(location)
        Catch ex As Exception
            ' The failure is reported through ExcepcionSilenciosa and not rethrown, so callers
            ' must handle a Nothing result.
            ex.ExcepcionSilenciosa()
            Return Nothing
        End Try
    End Function

    <System.Runtime.CompilerServices.Extension()>
    Public Function Directory(location As IReadableFileLocation) As DirectoryInfo
        ' Only local files have a DirectoryInfo; any other location gives Nothing.
        If TypeOf location Is FileLocation Then
            Return DirectCast(location, FileLocation).File.Directory
        Else
            Return Nothing
        End If
    End Function

    <System.Runtime.CompilerServices.Extension()>
    Public Function SydadexDeserialize(Of T)(location As IReadableFileLocation) As T
        ' The header is stripped so only the body is deserialized, and the containing directory's
        ' path is passed along with it.
        Return Sql.SydadexDeserialize(Of T)(ReadAllText(location).RemoveYamlHeader(), location.Directory.ToGenericPathString)
    End Function

    <System.Runtime.CompilerServices.Extension()>
    Public Function TrySydadexDeserialize(Of T)(location As IReadableFileLocation) As T
        Return [Try](Of T)(Function() location.SydadexDeserialize(Of T), Nothing)
    End Function

    <System.Runtime.CompilerServices.Extension()>
    Public Sub WriteBytes(location As IFileLocation, bytes As Byte())
        location.WriteBytes(bytes)
    End Sub

    ''' <summary>
    ''' The text of the file (its encoding read from its byte order mark, UTF-8 otherwise).
    ''' </summary>
    <System.Runtime.CompilerServices.Extension()>
    Public Function ReadAllText(file As IO.FileInfo) As String
        Return IO.File.ReadAllText(file.FullName)
    End Function

    <System.Runtime.CompilerServices.Extension()>
    Public Function ReadAllText(location As IReadableFileLocation) As String
        ' Reads through the location's bytes rather than a file path, so non-local locations work
        ' too.
        Return location.ReadAllBytes.GetString
    End Function

    <System.Runtime.CompilerServices.Extension()>
    Public Sub WriteObject(Of T)(location As IFileLocation, content As T)
        ' Goes through WriteText so the writable-location and byte order mark rules below apply to
        ' serialized objects as well.
        Dim text As String = content.SydadexSerialize
        location.WriteText(text)
    End Sub

    <System.Runtime.CompilerServices.Extension()>
    Public Sub WriteText(location As IFileLocation, content As String, Optional engine As EngineContext = Nothing)
        ' A writable location handles its own encoding and receives the engine. Otherwise the text
        ' is encoded here and written as raw bytes.
        If TypeOf location Is IFileLocationFileWritable Then
            DirectCast(location, IFileLocationFileWritable).WriteText(content, engine)
        Else
            Dim bytes As Byte() = System.Text.Encoding.UTF8.GetBytes(content)
            ' A string that already starts with the BOM character encodes to the three preamble
            ' bytes by itself, so the preamble is added only when that character is missing.
            If Not content.HasBom Then
                bytes = System.Text.Encoding.UTF8.GetPreamble.Concat(bytes).ToArray
            End If
            location.WriteBytes(bytes)
        End If
    End Sub

    <System.Runtime.CompilerServices.Extension()>
    Public Function ReadSydadexXml(location As IReadableFileLocation) As ICmlElement
        ' Parses only the body, because the header block is not part of the markup.
        Return location.ReadAllText().RemoveYamlHeader().ToSydadexXml(Nothing)
    End Function

    <System.Runtime.CompilerServices.Extension()>
    Public Function TryReadHeaderProperty(Of T)(fi As IReadableFileLocation, name As String) As T 'De Documentation y RepositoryFile
        ' A missing file returns Nothing without a read. Other failures fall back to Nothing
        ' through Try.
        If Not fi.Exists Then Return Nothing
        Return Sql.Try(Of T)(Function() fi.ReadHeaderProperty(Of T)(name), Nothing)
    End Function

    <System.Runtime.CompilerServices.Extension()>
    Public Function ReadHeaderProperty(Of T)(fi As IReadableFileLocation, name As String) As T
        Dim expressionDictionary As ExpressionDictionary = fi.TrySydadexXmlHeader

        ' A missing file or an unparsable header yields no dictionary, and therefore no value.
        If expressionDictionary Is Nothing Then Return Nothing

        ' The value is resolved with the parent directory's Localizator, while SydadexXmlHeader
        ' parses with the location's own.
        Return expressionDictionary.GetItem(Of T)(name, fi.ParentDirectory.Localizator)
    End Function

    <System.Runtime.CompilerServices.Extension()>
    Public Function TrySydadexXmlHeader(fi As IReadableFileLocation) As ExpressionDictionary
        Return [Try](Of ExpressionDictionary)(Function() fi.SydadexXmlHeader, Nothing)
    End Function

    <System.Runtime.CompilerServices.Extension()>
    Public Function SydadexXmlHeader(Of T)(fi As IReadableFileLocation) As T
        ' Converts the whole header dictionary into a T.
        Return fi.SydadexXmlHeader.ConvertTo(Of T)(Nothing)
    End Function

    <System.Runtime.CompilerServices.Extension()>
    Public Function SydadexXmlHeader(fi As IReadableFileLocation) As ExpressionDictionary
        ' A file that does not exist has no header, so Nothing is returned before any read.
        If Not fi.Exists Then Return Nothing
        Return fi.YamlHeader.ReadExpressionDictionaryHeader(fi.Localizator)
    End Function

    <System.Runtime.CompilerServices.Extension()>
    Public Function YamlHeader(fi As IReadableFileLocation) As String
        If fi.Exists Then
            Return ReadAllText(fi).YamlHeader()
        End If
        Return Nothing
    End Function

    <System.Runtime.CompilerServices.Extension()>
    Public Sub WriteHeaderProperty(Of T)(fi As IFileLocation, name As String, value As T) 'De Documentation y RepositoryFile
        ' Starting from the existing header keeps every other key. A file without a header starts
        ' from an empty dictionary.
        Dim header As ExpressionDictionary = fi.SydadexXmlHeader().IfIsNull(New ExpressionDictionary)
        header.SetItemOrNull(name, value)
        fi.WriteHeader(header)
    End Sub

    <System.Runtime.CompilerServices.Extension()>
    Public Sub WriteHeader(fi As IFileLocation, header As ExpressionDictionary) 'De Documentation y RepositoryFile
        ' An existing file keeps its body after the header is replaced. A new file gets only the
        ' header.
        If fi.Exists Then
            fi.WriteText(header, fi.RemoveYamlHeader())
        Else
            fi.WriteText(header, String.Empty)
        End If
    End Sub

    <System.Runtime.CompilerServices.Extension()>
    Private Sub WriteText(ByVal fi As IFileLocation, header As ExpressionDictionary, content As String)
        ' Turns the dictionary into header text before it is placed in the file layout.
        fi.WriteText(header.SydadexXmlHeader, content)
    End Sub

    <System.Runtime.CompilerServices.Extension()>
    Friend Sub WriteText(ByVal fi As IFileLocation, header As String, content As String)
        ' The layout is "---", the trimmed header, "---", a blank line, then the body with its
        ' leading whitespace removed. For example, header "Guid: a1" and content "\n\nBody"
        ' produce "---\nGuid: a1\n---\n\nBody". An empty header writes no block at all, and both
        ' empty give an empty string.
        Dim sb As New StringBuilder
        If Not header.IsNullOrEmpty Then
            sb.AppendLine("---")
            sb.AppendLine(header.TrimAllWhitespace)
            sb.AppendLine("---")
            sb.AppendLine()
        End If
        If Not content.IsNullOrEmpty Then
            sb.Append(content.TrimStartWhitespaces)
        End If
        fi.WriteText(sb.ToString)
    End Sub

    <System.Runtime.CompilerServices.Extension()>
    Public Function RemoveYamlHeader(ByVal fi As IReadableFileLocation) As String
        Return fi.ReadAllText.RemoveYamlHeader
    End Function

    <System.Runtime.CompilerServices.Extension()>
    Public Sub CreateIfNotExists(ByVal fi As IFileLocation)
        If Not fi.Exists Then
            ' An empty string is written to create the file. On a non-writable location this still
            ' writes the three preamble bytes, because "" has no BOM.
            fi.WriteText(String.Empty)
        End If
    End Sub

    <System.Runtime.CompilerServices.Extension()>
    Public Sub SaveObject(Of T)(file As IFileLocation, item As T) 'De Documentation y RepositoryFile
        ' The public form never skips nulls, so every serializable property is written, even when
        ' it is Nothing.
        SaveObject(file, item, False)
    End Sub

    <System.Runtime.CompilerServices.Extension()>
    Private Sub SaveObject(Of T)(file As IFileLocation, item As T, skipNulls As Boolean) 'De Documentation y RepositoryFile
        ' The existing header is the starting point, so keys that do not belong to the type are
        ' kept.
        Dim expressionDictionary As ExpressionDictionary = file.SydadexXmlHeader.IfIsNull(New ExpressionDictionary)

        ' SerializationType can point to another type whose properties are written instead. When
        ' it gives Nothing, T's own properties are used.
        Dim itemType As Type = GetType(T).SerializationType
        If itemType Is Nothing Then
            itemType = GetType(T)
        End If

        For Each pi As Reflection.PropertyInfo In itemType.GetSerializableProperties()
            Dim value As Object = pi.GetValue(item)
            value = pi.ConvertValueForSerializeAsString(value)
            ' With skipNulls False every value is stored. With True a Nothing value removes its
            ' key instead.
            If skipNulls = False OrElse value IsNot Nothing Then
                expressionDictionary.SetItemOrNull(pi.Name, value)
            Else
                expressionDictionary.RemoveIfExists(pi.Name)
            End If
        Next
        file.WriteHeader(expressionDictionary)
    End Sub

    <System.Runtime.CompilerServices.Extension()>
    Public Function ReadObject(Of T)(file As IReadableFileLocation) As T 'De Documentation y RepositoryFile
        ' A new instance is filled from the header. Keys with no matching settable property on T
        ' are ignored, and properties missing from the header keep the values the new instance
        ' starts with.
        Dim obj As Object = GetType(T).Create(Nothing)
        Dim expressionDictionary As ExpressionDictionary = file.SydadexXmlHeader.IfIsNull(New ExpressionDictionary)

        For Each pName As String In expressionDictionary.Keys
            Dim pi As Reflection.PropertyInfo = GetType(T).GetPropertyByName(pName)
            If pi IsNot Nothing AndAlso pi.SetMethod IsNot Nothing Then
                ' The stored header value is converted to the property's type before it is
                ' assigned.
                Dim value As Object = pi.PropertyType.CreateFrom(expressionDictionary(pName), Nothing)
                pi.SetValue(obj, value)
            End If
        Next
        Return obj
    End Function

    <System.Runtime.CompilerServices.Extension()>
    Public Function SydadexDeserializeGuid(fi As IReadableFileLocation) As String 'De Documentation y RepositoryFile
        ' Reads the "Guid" property from the full file text, header included.
        Return fi.ReadAllText.ReadProperty(Of String)("Guid", Nothing)
    End Function

    <System.Runtime.CompilerServices.Extension()>
    Public Function TrySydadexDeserializeGuid(fi As IReadableFileLocation) As String 'De Documentation y RepositoryFile
        Return [Try](Of String)(Function() fi.SydadexDeserializeGuid(), Nothing)
    End Function


    <System.Runtime.CompilerServices.Extension()>
    Public Function NiceMarkdownTransform(fi As IReadableFileLocation) As XDocument
        Return fi.ReadAllText.NiceMarkdownTransform(Nothing)
    End Function

    <System.Runtime.CompilerServices.Extension()>
    Public Function GuidOfDocumentationItem(fi As IFileLocation) As String 'De SydadexDoc
        ' The part of the file name before the first "-", trimmed: "ab12 - Intro.md" gives "ab12".
        ' A name with no dash gives the whole name.
        Return fi.FileName.Split("-", StringSplitOptions.None).FirstOrDefault.TrimAllWhitespace()
    End Function

    <System.Runtime.CompilerServices.Extension()>
    Public Sub DeleteIfExists(fi As IFileLocation) 'De Documentation y RepositoryFile
        ' Checks Exists first, so a missing file is not deleted.
        If fi.Exists Then fi.Delete()
    End Sub

    <System.Runtime.CompilerServices.Extension()>
    Public Sub TryDelete(fi As IFileLocation)
        Try
            fi.Delete()
        Catch ex As Exception
            ' A failed delete is only reported through ExcepcionSilenciosa; the caller continues.
            ex.ExcepcionSilenciosa()
        End Try
    End Sub

    <System.Runtime.CompilerServices.Extension()>
    Public Sub UpdateAndSaveRegisteredServer(location As IReadableFileLocation) 'De Documentation y RepositoryFile
        ' Nothing happens unless a registered server is found. The file extension then chooses
        ' what to refresh: metadata refreshes catalogs, rep refreshes reports, and any other
        ' extension refreshes nothing.
        Dim registeredServer As RegisteredServer = location.FindRegisteredServer
        If registeredServer IsNot Nothing Then
            If location.FileExtension = FileExtensions.metadata Then
                registeredServer.RefreshServerItemsAndSave(RegisteredServerItemKind.Catalog)
            ElseIf location.FileExtension = FileExtensions.rep Then
                registeredServer.RefreshServerItemsAndSave(RegisteredServerItemKind.Report)
            End If
        End If
    End Sub

    <System.Runtime.CompilerServices.Extension()>
    Public Function ToCatalogDefinition(file As IReadableFileLocation) As CatalogDefinition
        ' A Nothing file gives Nothing instead of a definition.
        If file Is Nothing Then Return Nothing
        Return New CatalogDefinition(file)
    End Function

    <System.Runtime.CompilerServices.Extension()>
    Public Function ToReportDefinition(file As IReadableFileLocation) As ReportDefinition 'DE REPOSITORY
        If file Is Nothing Then Return Nothing
        Return New ReportDefinition(file)
    End Function

    <System.Runtime.CompilerServices.Extension()>
    Public Function ReadContentWithoutYaml(file As IFileLocation) As String
        ' Returns the file body with the header block removed.
        Return file.ReadAllText.RemoveYamlHeader
    End Function

#Region "Dataset"

#Disable Warning BC42105 ' La función no devuelve un valor en todos los caminos de acceso de código
    <System.Runtime.CompilerServices.Extension()>
    Public Function ReadDataset(location As IFileLocation, engine As EngineContext) As DataSet
        ' A local file is read through its FileInfo. For any other location the content is
        ' checked: text starting with "{" is treated as JSON, and anything else is read from a
        ' stream. When ToStream gives Nothing, the ?. operator makes the result Nothing.
        If TypeOf location Is FileLocation Then
            Return DirectCast(location, FileLocation).File.ReadDataset()
        Else
            Dim content As String = location.ReadAllText()
            Select Case content.FirstCharacter
                Case "{"
                    Return content.JsonToDataset
                Case Else
                    Return content.ToStream?.ReadDataset
            End Select
        End If
    End Function
#Enable Warning BC42105 ' La función no devuelve un valor en todos los caminos de acceso de código

#End Region
End Module
