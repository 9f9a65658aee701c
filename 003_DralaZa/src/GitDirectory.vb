' Wraps a local git working copy through LibGit2Sharp for staging, committing, tagging, pulling,
' pushing, fetching and hard resets against the remote named origin. The constructor rejects
' directories that are not git repositories. Most operations share one Repository opened lazily
' and kept until Dispose, while StageAll and StageFile each open and close their own Repository on
' the same path. PullCommitAndPushFiles chains Pull, StageFile for each file, a commit only when
' something is staged, and Push. GitHubToken supplies the pull and push options, and merges and
' commits sign as the machine name with a fixed address.
Imports ValmeZo
Imports ValmeZo.Language
Imports Sydadex.Sql
Imports LibGit2Sharp

''' <summary>
''' Representa un directorio de git
''' </summary>
Public Class GitDirectory
    Implements IDisposable

    ''' <summary>
    ''' Remote used by Push(credentials) and PushTag, and the only remote ResetHard accepts.
    ''' </summary>
    Const DefaultRemoteName As String = "origin"

    Property Directory As IO.DirectoryInfo
    Sub New(dir As IO.DirectoryInfo)
        Me.Directory = dir
        If Not dir.IsGitDirectory Then Throw New SydadexException(String.Format(Literals.NotAGitRepositoryColonParameter, dir.FullName))
        ' Every Repository this object opens uses this path.
        FullName = Me.Directory.FullName

    End Sub

    ''' <summary>
    ''' Implicit conversion runs the constructor, so converting a non-git directory throws.
    ''' </summary>
    Public Overloads Shared Widening Operator CType(dir As IO.DirectoryInfo) As GitDirectory
        Return New GitDirectory(dir)
    End Operator

    Public Sub StageAll()

        Using g As New Repository(FullName)

            ' Stages every path matching the wildcard through a short-lived Repository, separate
            ' from the shared one.
            Commands.Stage(g, "*")

        End Using

    End Sub

    ''' <summary>
    ''' solo se va a valer si el archivo existe (lógico), entrará en stage.
    ''' </summary>
    ''' <param name="fi"></param>
    ''' <remarks></remarks>
    Public Sub StageFile(fi As IO.FileInfo)

        Using g As New Repository(FullName)

            ' The index entry is relative to the repository root that the file's own directory
            ' resolves to.
            Dim relativePath As String = fi.RelativePathFrom(fi.Directory.GitDirectory())

            g.Index.Add(relativePath)
            ' Write saves the new entry to the on-disk index; without it the change would stay in
            ' this Repository's in-memory index, which is disposed at End Using.
            g.Index.Write()
        End Using

    End Sub

    ReadOnly FullName As String

    Function GitSignature() As Signature
        ' Built fresh on each call, so Commit's author and committer each take their own
        ' timestamp.
        Return New Signature(Device.ComputerName, "info@vendor.example", DateTimeOffset.Now)
    End Function

    ''' <summary>
    ''' Hay que asegurarse antes de llamar a esta función que el stage contiene ficheros
    ''' </summary>
    ''' <param name="msg"></param>
    ''' <remarks></remarks>
    Public Sub Commit(msg As String)
        ' An empty stage throws ThereAreNoFilesInStage instead of producing an empty commit.
        If HasFilesInStage() Then
            Repository.Commit(msg, GitSignature, GitSignature, Nothing)
        Else
            Throw New SydadexException(Literals.ThereAreNoFilesInStage)
        End If
    End Sub

    Public Sub CommitIfStageNotEmpty(msg As String)
        If HasFilesInStage() Then
            ' Commit checks the stage again, so the status is read twice.
            Commit(msg)
        End If
    End Sub

    Public Sub PullCommitAndPushFiles(files As IEnumerable(Of IO.FileInfo), msg As String, credentials As GitHubToken)

        Dim remoteName = DefaultRemoteName
        ' Pulling first puts the new commit on top of the remote history before the push.
        Pull(credentials)

        For Each fi In files
            StageFile(fi)
        Next

        CommitIfStageNotEmpty(msg)

        ' Push runs even when no commit was made.
        Push(remoteName, credentials)

    End Sub

    Private Function GetPull(pullOptions As LibGit2Sharp.PullOptions) As MergeResult
        Return Commands.Pull(Repository, GitSignature, pullOptions)
    End Function

    Public Sub Pull(credentials As GitHubToken)

        GetPull(credentials.PullOptions())

    End Sub

    Public Sub Push(credentials As GitHubToken)
        Push(DefaultRemoteName, credentials)
    End Sub

    ''' <summary>
    ''' Realiza una función de push
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Push(remoteName As String, credentials As GitHubToken)

        Dim SignatureGit = Me.GitSignature

        Dim remote = Repository.Network.Remotes(remoteName)
        If remote Is Nothing Then Throw New SydadexException(String.Format(Literals.BranchNotFoundColonParameter, remoteName))

        ' Pushes the branch that is currently checked out.
        Dim pushRefSpec = Repository.Head.CanonicalName
        ' A refspec without a colon pushes to the remote branch of the same name, for example
        ' refs/heads/main.
        Repository.Network.Push(remote, pushRefSpec, credentials.PushOptions())

    End Sub

    Public Sub ApplyAndPushGitTag(tagName As String, credentials As GitHubToken)
        Dim tag = ApplyGitTag(tagName)
        PushTag(tag, credentials)
    End Sub

    Public Function ApplyGitTag(tagName As String) As Tag
        ' Tags the commit at HEAD locally only; PushTag sends it to origin.
        Return Repository.ApplyTag(tagName)
    End Function


    Public Sub RemoveGitTag(tagName As String)
        Dim tag = Repository.Tags(tagName)
        Repository.Tags.Remove(tag)
    End Sub

    ''' <summary>
    ''' Realiza una función de push
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub PushTag(tag As Tag, credentials As GitHubToken)
        Dim remote = Repository.Network.Remotes(DefaultRemoteName)
        If remote Is Nothing Then Throw New SydadexException(String.Format(Literals.BranchNotFoundColonParameter, DefaultRemoteName))
        ' Pushes only the tag ref, for example refs/tags/v1.2.
        Repository.Network.Push(remote, tag.CanonicalName, credentials.PushOptions())
    End Sub

    Public Sub ResetHard(credentials As GitHubToken)

        Dim repo = Repository
        ' Proceeds only when HEAD tracks a branch on origin; a missing tracked branch or another
        ' remote throws.
        If RemoteName() <> DefaultRemoteName Then Throw New SydadexException(Literals.UnexpectedSituation)

        Dim logMessage = String.Empty

        Dim remote = repo.Network.Remotes(RemoteName)
        ' Fetches with origin's configured refspecs so the tracked branch holds the remote tip.
        Commands.Fetch(repo, remote.Name, remote.FetchRefSpecs.Select(Function(x) x.Specification), credentials.PullOptions().FetchOptions, logMessage)

        ' After the fetch, the first commit of the tracked branch is its tip; the hard reset
        ' discards local commits and changes to match it.
        Dim lastCommit = repo.Head.TrackedBranch.Commits.First
        repo.Reset(LibGit2Sharp.ResetMode.Hard, lastCommit)

    End Sub

    Function RemoteName() As String
        ' Nothing when HEAD tracks no branch, which never equals origin.
        Return TrackedBranch?.RemoteName
    End Function

    Public Function HasOriginDefined() As Boolean
        Return RemoteName() = DefaultRemoteName
    End Function

    ReadOnly Property Name As String
        Get
            Return Directory.Name
        End Get
    End Property

    Dim _Repository As Repository
    ''' <summary>
    ''' Opened on first use and reused by every later call until Dispose.
    ''' </summary>
    ReadOnly Property Repository As Repository
        Get
            If _Repository Is Nothing Then
                _Repository = New Repository(FullName)
            End If
            Return _Repository
        End Get
    End Property

    Function TrackedBranch() As Branch

        Return Repository.Head?.TrackedBranch

    End Function

    Function HasFilesInStage() As Boolean
        Return FilesInStage() > 0
    End Function

    Function FilesInStage() As Integer
        Dim status = Repository.RetrieveStatus
        ' Adds the Staged, Added and Removed sets; for example one added file plus one removed
        ' file gives 2.
        Return status.Staged.Count + status.Added.Count + status.Removed.Count
    End Function

    Public Sub Fetch(credentials As GitHubToken)

        Dim logMessage = String.Empty

        Dim repo = Repository
        ' Uses whatever remote HEAD tracks, unlike ResetHard, which insists on origin.
        Dim remote = Repository.Network.Remotes(RemoteName)
        Dim refSpecs = remote.FetchRefSpecs.Select(Function(x) x.Specification)
        Commands.Fetch(repo, remote.Name, refSpecs, credentials.PullOptions().FetchOptions, logMessage)

    End Sub

#Region "Disposable interface"
    ' To detect redundant calls
    Private disposedValue As Boolean

    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
                Me.Repository.Dispose()
            End If

            _Repository = Nothing
        End If
        Me.disposedValue = True
    End Sub


    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
        Dispose(True)
    End Sub
#End Region

End Class
