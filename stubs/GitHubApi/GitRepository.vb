' Stand-in for a GitHub repository behind the GitHub REST API: blobs, trees, commits and branches kept in memory.
Imports System.Security.Cryptography
Imports System.Text

''' <summary>
''' A repository as the git data API sees it: blobs by SHA, trees (path to blob SHA), commits and
''' branch heads. A branch that was never written starts with an empty commit.
''' </summary>
Public Class GitRepository

    Public Property Id As Integer
    Public Property Owner As String
    Public Property Name As String

    Public ReadOnly Blobs As New Dictionary(Of String, Byte())
    Public ReadOnly Trees As New Dictionary(Of String, Dictionary(Of String, String))
    Public ReadOnly Commits As New Dictionary(Of String, GitCommit)
    Public ReadOnly Heads As New Dictionary(Of String, String)
    Public ReadOnly Issues As New List(Of Dictionary(Of String, Object))

    Public Class GitCommit
        Public Property Sha As String
        Public Property TreeSha As String
        Public Property Parents As New List(Of String)
        Public Property Message As String
    End Class

    Public Shared Function Sha1Hex(bytes As Byte()) As String
        Return Convert.ToHexString(SHA1.HashData(bytes)).ToLowerInvariant
    End Function

    ''' <summary>
    ''' Stores a blob under git's SHA of it ("blob LENGTH\0" followed by the content).
    ''' </summary>
    Public Function AddBlob(content As Byte()) As String
        Dim header = Encoding.ASCII.GetBytes($"blob {content.Length}" & ChrW(0))
        Dim sha = Sha1Hex(header.Concat(content).ToArray)
        Blobs(sha) = content
        Return sha
    End Function

    Public Function AddTree(files As Dictionary(Of String, String)) As String
        Dim text = String.Join(vbLf, files.OrderBy(Function(f) f.Key, StringComparer.Ordinal).Select(Function(f) $"{f.Key} {f.Value}"))
        Dim sha = Sha1Hex(Encoding.UTF8.GetBytes("tree " & text))
        Trees(sha) = New Dictionary(Of String, String)(files)
        Return sha
    End Function

    Public Function AddCommit(treeSha As String, parents As IEnumerable(Of String), message As String) As String
        Dim text = $"commit {treeSha} {String.Join(",", parents)} {message} {Date.UtcNow.Ticks} {Commits.Count}"
        Dim commit As New GitCommit With {.Sha = Sha1Hex(Encoding.UTF8.GetBytes(text)), .TreeSha = treeSha, .Message = message}
        commit.Parents.AddRange(parents)
        Commits(commit.Sha) = commit
        Return commit.Sha
    End Function

    Public Function Head(branch As String) As String
        If Not Heads.ContainsKey(branch) Then Heads(branch) = AddCommit(AddTree(New Dictionary(Of String, String)), {}, "Initial commit")
        Return Heads(branch)
    End Function

    ''' <summary>
    ''' The files (path to blob SHA) of the branch's head.
    ''' </summary>
    Public Function Files(branch As String) As Dictionary(Of String, String)
        Return Trees(Commits(Head(branch)).TreeSha)
    End Function

    ''' <summary>
    ''' Commits the branch's files changed by the action (a file written or removed).
    ''' </summary>
    Public Function CommitChange(branch As String, message As String, change As Action(Of Dictionary(Of String, String))) As String
        Dim files As New Dictionary(Of String, String)(Me.Files(branch))
        change(files)
        Dim sha = AddCommit(AddTree(files), {Head(branch)}, message)
        Heads(branch) = sha
        Return sha
    End Function

    ''' <summary>
    ''' Whether moving the branch to the commit keeps its history (the current head is one of the
    ''' commit's ancestors).
    ''' </summary>
    Public Function IsFastForward(branch As String, commitSha As String) As Boolean
        Dim current = Head(branch)
        Dim pending As New Stack(Of String)({commitSha})
        While pending.Count > 0
            Dim sha = pending.Pop
            If sha = current Then Return True
            If Commits.ContainsKey(sha) Then
                For Each p In Commits(sha).Parents
                    pending.Push(p)
                Next
            End If
        End While
        Return False
    End Function

End Class
