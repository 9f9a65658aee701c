Imports Sydadex.Sql

''' <summary>
''' Parses a host pattern into a lowercased host and optional port, or a match-all default for empty
''' or "*", converts implicitly to and from String, and tests whether a Uri matches it.
''' </summary>
<StringWidening>
Public Class HostString

    Public Sub New(host As String)
        ' An empty host or "*" matches every host and port.
        If host.IsNullOrEmpty Or host = "*" Then
            IsDefault = True
        ElseIf host.Contains(":") Then
            ' Host is the text before the first colon, so "Example.com:8080" gives Host
            ' "example.com" and Port 8080.
            Me.Host = host.Split(":", StringSplitOptions.None).First.ToLower
            ' The port is the text after the last colon. Empty or non-numeric text gives port 0,
            ' so "host:" matches only port 0.
            Dim portText = host.Split(":", StringSplitOptions.None).Last
            Me.Port = If(portText.IsNotNullOrEmpty AndAlso portText.AreAllNumbers, portText.ToInt, 0)
        Else
            Me.Host = host.ToLower
        End If
    End Sub

    Public Shared Widening Operator CType(host As HostString) As String
        Return host?.ToString
    End Operator

    Public Shared Widening Operator CType(txt As String) As HostString
        ' A Nothing string stays Nothing, while an empty string becomes the match-all pattern.
        Return If(txt Is Nothing, Nothing, New HostString(txt))
    End Operator

    Public Overrides Function ToString() As String
        If IsDefault Then Return "*"
        Return If(Port.HasValue, $"{Host}:{Port}", Host)
    End Function


    Public ReadOnly IsDefault As Boolean
    Public ReadOnly Host As String
    Public ReadOnly Port As Integer?

    Public Function Contains(uri As Uri) As Boolean
        If uri Is Nothing Then Return False
        If IsDefault Then Return True
        Dim default_port As Integer = 80
        If Port IsNot Nothing Then
            default_port = Port.Value
        ElseIf uri.Scheme = "https" Then
            default_port = 443
        End If
        ' Both hosts are lowercased, so the comparison ignores case.
        Return uri.Port = default_port AndAlso uri.Host.ToLower = Host
    End Function

End Class
