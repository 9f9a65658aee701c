' Wraps a raw Content-Type header string and splits it on semicolons into a main type and an
' optional charset. From those parts it builds either a MediaTypeHeaderValue or a matching
' MimeType enum value, and the shared GetMediaType is a one-call shortcut for the former.
Imports System.Net.Http.Headers

Public Class ContentTypeString
    Private ContentType As String
    Public Sub New(contentType As String)
        Me.ContentType = contentType
    End Sub

    Public ReadOnly Property ContentMimeType() As MimeType
        Get
            Dim currentMainType As String = Me.MainType
            ' Scans every MimeType value and takes the first whose DescriptionAttribute equals the
            ' main type exactly, so case or stray spaces prevent a match; with no match the
            ' IfIsNull fallback gives MimeType.none.
            Return Sydadex.Sql.ExtensionesDeType.GetEnumerationValues(GetType(MimeType)).OfType(Of System.Enum)().
                Select(Function(mime As System.Enum) CType(mime, MimeType)).
                Where(Function(m) m.DescriptionAttribute = currentMainType).
                FirstOrDefault.IfIsNull(MimeType.none)
        End Get
    End Property

    Public ReadOnly Property MainType As String
        Get
            ' Keeps everything before the first semicolon, untrimmed, so "text/html;
            ' charset=utf-8" gives "text/html"; a null ContentType yields Nothing.
            Return ContentType?.Split(";").First()
        End Get
    End Property

    Public ReadOnly Property CharSet As String
        Get
            If ContentType?.Contains(";") Then
                ' Only the last segment is inspected, and StartsWith is case-sensitive, so
                ' "text/html; charset=utf-8" gives "utf-8" but "Charset=utf-8" gives Nothing.
                Dim charSetPart As String = ContentType.Split(";").Last.Trim()
                If charSetPart.StartsWith("charset=") Then
                    Return charSetPart.Split("=").Last
                End If
            End If
            Return Nothing
        End Get
    End Property

    Public ReadOnly Property MediaType As MediaTypeHeaderValue
        Get
            If MainType Is Nothing Then Return Nothing
            ' The MediaTypeHeaderValue constructor throws on a malformed media type, so an
            ' unparsable header fails here rather than returning Nothing.
            Dim _MediaType As New MediaTypeHeaderValue(MainType)
            _MediaType.CharSet = CharSet
            Return _MediaType
        End Get
    End Property

    Public Shared Function GetMediaType(contentType As String) As MediaTypeHeaderValue
        Dim _ContentTypeString As New ContentTypeString(contentType)
        Return _ContentTypeString.MediaType
    End Function

End Class
