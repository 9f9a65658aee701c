Imports System.IO

Namespace Global.Sydadex.Sql

    ''' <summary>
    ''' A path that may point at the local file system ("C:\data\x.sql", "data/x.sql") or, through
    ''' a protocol, at another drive ("github://owner.repository.branch/dir/x.sql",
    ''' "s3://bucket/dir/x.sql"). Protocol is Nothing for local paths; otherwise Host is the part
    ''' after "//" up to the next "/", and Path the rest, starting with "/".
    ''' </summary>
    Public Class GenericPathString

        Private Const ProtocolSeparator As String = "://"

        Private ReadOnly Value As String

        Public Sub New(path As String)
            Me.Value = path
        End Sub

        Public Sub New(dir As DirectoryInfo)
            Me.New(dir?.FullName)
        End Sub

        ''' <summary>
        ''' The protocol in lower case ("github", "s3"...), or Nothing for a local path. A drive
        ''' letter ("C:\") is no protocol: a protocol needs "://" and at least two letters.
        ''' </summary>
        Public ReadOnly Property Protocol As String
            Get
                If Value Is Nothing Then Return Nothing
                Dim pos = Value.IndexOf(ProtocolSeparator, StringComparison.Ordinal)
                If pos < 2 Then Return Nothing
                Dim scheme = Value.Substring(0, pos)
                If Not scheme.All(Function(c) Char.IsLetterOrDigit(c) OrElse c = "+"c OrElse c = "-"c OrElse c = "."c) Then Return Nothing
                Return scheme.ToLowerInvariant
            End Get
        End Property

        Public ReadOnly Property IsLocal As Boolean
            Get
                Return Protocol Is Nothing
            End Get
        End Property

        ''' <summary>
        ''' For a protocol path, the part between "://" and the next "/"; Nothing for a local path.
        ''' </summary>
        Public ReadOnly Property Host As String
            Get
                If IsLocal Then Return Nothing
                Dim rest = AfterProtocol()
                Dim slash = rest.IndexOf("/"c)
                Return If(slash < 0, rest, rest.Substring(0, slash))
            End Get
        End Property

        ''' <summary>
        ''' For a protocol path, the part after the host, from its "/" on ("" when there is none);
        ''' for a local path, the whole path.
        ''' </summary>
        Public ReadOnly Property Path As String
            Get
                If IsLocal Then Return Value
                Dim rest = AfterProtocol()
                Dim slash = rest.IndexOf("/"c)
                Return If(slash < 0, String.Empty, rest.Substring(slash))
            End Get
        End Property

        Private Function AfterProtocol() As String
            Return Value.Substring(Value.IndexOf(ProtocolSeparator, StringComparison.Ordinal) + ProtocolSeparator.Length)
        End Function

        Public Function IsNullOrEmpty() As Boolean
            Return String.IsNullOrEmpty(Value)
        End Function

        ''' <summary>
        ''' The local path as a DirectoryInfo; Nothing for an empty or protocol path.
        ''' </summary>
        Public Function ToDirectoryInfo() As DirectoryInfo
            If IsNullOrEmpty() OrElse Not IsLocal Then Return Nothing
            Return New DirectoryInfo(Value)
        End Function

        ''' <summary>
        ''' The local path as a FileInfo; Nothing for an empty or protocol path.
        ''' </summary>
        Public Function ToFileInfo() As FileInfo
            If IsNullOrEmpty() OrElse Not IsLocal Then Return Nothing
            Return New FileInfo(Value)
        End Function

        ''' <summary>
        ''' The path as a String, FileInfo, DirectoryInfo or Uri (an absolute Uri for protocol
        ''' paths and rooted local paths, a relative one otherwise).
        ''' </summary>
        Public Function ConvertTo(Of T)() As T
            Dim target = GetType(T)
            Dim result As Object
            If target Is GetType(String) OrElse target Is GetType(Object) Then
                result = Value
            ElseIf target Is GetType(FileInfo) Then
                result = ToFileInfo()
            ElseIf target Is GetType(DirectoryInfo) Then
                result = ToDirectoryInfo()
            ElseIf target Is GetType(Uri) Then
                result = If(Value Is Nothing, Nothing, New Uri(Value, If(IsLocal AndAlso Not IO.Path.IsPathRooted(Value), UriKind.Relative, UriKind.Absolute)))
            ElseIf target Is GetType(GenericPathString) Then
                result = Me
            Else
                Throw New InvalidCastException($"{NameOf(GenericPathString)} -> {target.Name}")
            End If
            Return CType(result, T)
        End Function

        Public Overrides Function ToString() As String
            Return Value
        End Function

        Public Overrides Function Equals(obj As Object) As Boolean
            Dim other = TryCast(obj, GenericPathString)
            Return other IsNot Nothing AndAlso String.Equals(Value, other.Value, StringComparison.Ordinal)
        End Function

        Public Overrides Function GetHashCode() As Integer
            Return If(Value Is Nothing, 0, Value.GetHashCode)
        End Function

        Public Shared Widening Operator CType(path As String) As GenericPathString
            Return If(path Is Nothing, Nothing, New GenericPathString(path))
        End Operator

        Public Shared Widening Operator CType(path As GenericPathString) As String
            Return path?.Value
        End Operator

        Public Shared Widening Operator CType(dir As DirectoryInfo) As GenericPathString
            Return If(dir Is Nothing, Nothing, New GenericPathString(dir))
        End Operator

    End Class

End Namespace
