' Stream helpers that load DataSets from XML, read streams as text or bytes, and wrap streams in
' HTTP responses. The FileInfo overload of InferDataset opens the schema file and delegates to the
' stream overload. GetString disposes the stream it reads, while ReadString leaves it open.
Imports System.IO
Imports Sydadex.Sql

Public Module ExtensionesDeStream

    <Runtime.CompilerServices.Extension>
    Public Function InferDataset(xml As Stream, schema As FileInfo) As DataSet
        ' A Nothing schema gives a Nothing schemaStream, which the other overload treats as having
        ' no schema; Using skips disposal of Nothing.
        Using schemaStream As Stream = schema?.ToStream
            Return xml.InferDataset(schemaStream)
        End Using
    End Function

    <Runtime.CompilerServices.Extension>
    Public Function InferDataset(xml As Stream, Optional schemaStream As Stream = Nothing) As DataSet
        Dim ds As New DataSet()
        ' Without a schema, column types are inferred from the XML data. With a schema, the schema
        ' defines the tables and columns, and any schema inline in the XML is ignored.
        If schemaStream Is Nothing Then
            ds.ReadXml(xml, XmlReadMode.InferTypedSchema)
        Else
            ds.ReadXmlSchema(schemaStream)
            ds.ReadXml(xml, XmlReadMode.IgnoreSchema)
        End If
        Return ds
    End Function

    <Runtime.CompilerServices.Extension>
    Public Function ReadDataset(stream As Stream) As DataSet
        Dim ds As New DataSet()
        ds.ReadXml(stream)
        Return ds
    End Function

    <Runtime.CompilerServices.Extension>
    Public Function GetString(stream As Stream) As String
        Using stream
            Using reader As New StreamReader(stream)
                Return reader.ReadToEnd()
            End Using
        End Using
    End Function

    <Runtime.CompilerServices.Extension>
    Public Function ToByteArray(stream As Stream) As Byte()
        ' MemoryStream.ToArray returns the whole buffer regardless of Position, whereas other
        ' streams are copied only from their current position.
        If TypeOf stream Is MemoryStream Then
            Return stream.Cast(Of MemoryStream).ToArray()
        ElseIf stream IsNot Nothing Then
            Using ms As New MemoryStream()

                stream.CopyTo(ms)
                Return ms.ToArray()
            End Using
        Else
            Return Nothing
        End If
    End Function

    <Runtime.CompilerServices.Extension>
    Public Function ToHttpResponseMessage(stream As Stream, contentType As MimeType) As Net.Http.HttpResponseMessage
        ' StreamContent reads the stream when the response is sent, so the caller must not dispose
        ' it beforehand.
        Dim content As New Net.Http.StreamContent(stream)
        content.SetContentType(contentType)
        Return New Net.Http.HttpResponseMessage With {.Content = content}
    End Function

    ''' <summary>
    ''' The rest of the stream read as text (UTF-8 unless it starts with another byte order mark).
    ''' </summary>
    <Runtime.CompilerServices.Extension>
    Public Function ReadString(stream As Stream) As String
        Using reader As New StreamReader(stream, Text.Encoding.UTF8, detectEncodingFromByteOrderMarks:=True, leaveOpen:=True)
            Return reader.ReadToEnd()
        End Using
    End Function

    ''' <summary>
    ''' The whole content of the stream, read as UTF-8 text, zipped as String.Zip does (UnZip and
    ''' UnZipToStream read it back).
    ''' </summary>
    <Runtime.CompilerServices.Extension>
    Public Function Zip(stream As MemoryStream) As String
        Return Text.Encoding.UTF8.GetString(stream.ToArray()).Zip()
    End Function

End Module
