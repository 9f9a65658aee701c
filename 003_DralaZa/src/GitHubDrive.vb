' Maps one branch of a GitHub repository, named by owner, repository and branch, onto the drive
' interfaces, with every remote call made through Octokit. Each public operation builds one client
' with CreateClient and passes it to private helpers, which block on the returned tasks through
' Result; the public layer then rethrows the relevant exception from any AggregateException. Files
' are tracked by blob sha: reads find the sha by listing the parent directory, and writes store
' the sha of the new content back on the GitHubFileLocation. Listings go through the contents API,
' one request per directory visited.
Imports ValmeZo
Imports Sydadex.Sql

Public Class GitHubDrive
    Implements IGitHubDrive
    Implements IDriveFileWritable

    ''' <summary>
    ''' Shared product header used to build every client here and in GitHubToken.Verify.
    ''' </summary>
    Friend Shared ReadOnly ProductHeader As New Octokit.ProductHeaderValue("Sydadex")

    ReadOnly Property UniqueName As String Implements IDrive.UniqueName
        Get
            Return String.Format("https://github.com/{0}/{1}", RepositoryOwner, RepositoryName)
        End Get
    End Property

    ReadOnly Property FilesUri As Uri
        Get
            ' Puts owner, repository and branch into the host joined by dots, the form the private
            ' constructor splits apart again.
            Return New Uri(String.Format("github://{0}.{1}.{2}", RepositoryOwner, RepositoryName, Branch))
        End Get
    End Property

    ReadOnly Property Icon16 As Images16 Implements IDrive.Icon16
        Get
            Return Images16.GitHub
        End Get
    End Property

    ReadOnly Property Icon32 As Images32 Implements IDrive.Icon32
        Get
            Return Images32.GitHub
        End Get
    End Property

    Public Property RepositoryName As String Implements IGitHubDrive.RepositoryName

    Public Property RepositoryOwner As String Implements IGitHubDrive.RepositoryOwner

    Public Property Branch As String Implements IGitHubDrive.Branch

    Public Property Credentials As IDriveCredentials Implements IDrive.Credentials

    Public Property UseDefaultCredentials As Boolean = True Implements IDrive.UseDefaultCredentials

    ReadOnly Property DefaultCredentials As IDriveCredentials Implements IDrive.DefaultCredentials
        Get
            ' Gives the token of the current EngineContext, or Nothing when the configured
            ' environment is not an EngineContext.
            Return TryCast(Config.Common.Environment, EngineContext)?.GitHubToken
        End Get
    End Property

    Sub New()

    End Sub

    Sub New(repoOwner As String, repoName As String, branch As String)
        Me.RepositoryOwner = repoOwner
        Me.RepositoryName = repoName
        Me.Branch = branch
    End Sub

    Sub New(path As Sql.GenericPathString)
        Me.New(path.Host, path.ToString())
    End Sub

    Sub New(url As Uri)
        Me.New(url.Host, url.ToString())
    End Sub

    ''' <summary>
    ''' The host must split on "." into exactly three parts, taken in order as owner, repository and
    ''' branch; "octo.repo.main" gives owner "octo", repository "repo", branch "main", while any
    ''' name that itself contains a dot makes four or more parts and throws with the full address in
    ''' the message.
    ''' </summary>
    Private Sub New(host As String, name As String)
        Dim partes = host.Split(".")
        If partes.Count = 3 Then
            Me.RepositoryOwner = partes.ElementAt(0)
            Me.RepositoryName = partes.ElementAt(1)
            Me.Branch = partes.ElementAt(2)
        Else
            Throw New SydadexException(Language.Literals.UrlNotRecognizedAsAwsS3ValidAddressParameterBetweenParentheses.Formato(name))
        End If
    End Sub

    Function CreateFileLocation(path As String) As IFileLocation Implements IDrive.CreateFileLocation
        Return New GitHubFileLocation(Me, path)
    End Function

    Function CreateDirectoryLocation(path As String) As IDirectoryLocation Implements IDrive.CreateDirectoryLocation
        Return New GitHubDirectoryLocation(Me, path)
    End Function

    ''' <summary>
    ''' Lists the whole subtree recursively and keeps only file entries, because only files can be
    ''' deleted through the contents API; an empty subtree deletes nothing.
    ''' </summary>
    Public Sub DeleteDirectory(location As GitHubDirectoryLocation)
        Dim cliente = CreateClient()
        Dim files = GetFiles(cliente, location, IO.SearchOption.AllDirectories)
        Dim files_ = files.Where(Function(c) c.Type = Octokit.ContentType.File).ToList()
        If files_.Count = 1 Then
            Dim file = files_.Single()
            DeleteFile(cliente, New GitHubFileLocation(Me, file.Path), file.Sha)
        ElseIf files_.Count > 0 Then
            Throw New NotImplementedException()
        End If
    End Sub

    Public Sub DeleteFile(location As GitHubFileLocation)
        Dim cliente = CreateClient()
        DeleteFile(cliente, location, location.Sha)
    End Sub

    ''' <summary>
    ''' The contents API needs the sha of the blob being removed, and the commit is made on this
    ''' drive's branch with a message built from the file name.
    ''' </summary>
    Private Sub DeleteFile(client As Octokit.GitHubClient, location As IRelativePathLocation, sha As String)
        Dim request = New Octokit.DeleteFileRequest(Language.Literals.DeletedFileParameterBetweenAccents.Formato(location.Name()), sha, Me.Branch)
        Try
            client.Repository.Content.DeleteFile(Me.RepositoryOwner, Me.RepositoryName, location.Path, request).Wait()
        Catch ex As AggregateException
            Throw ex.RelevantException
        End Try
    End Sub

    Public Function FilePathFromLocation(location As Common.ILocation) As String Implements Common.IDrive.FilePathFromLocation
        Return TryCast(location, GitHubFileLocation)?.Path
    End Function

    ''' <summary>
    ''' Looks up the current sha first, so the private overload can word the commit message as an
    ''' edit or a creation, then replaces it with the sha of the blob just written; if the write
    ''' throws, the location keeps the looked-up sha.
    ''' </summary>
    Public Sub WriteBytes(fileLocation As GitHubFileLocation, content As Byte()) Implements IDriveFileWritable.WriteBytes
        Dim convertContentToBase64 = Convert.ToBase64String(content)

        Dim cliente = CreateClient()
        Dim loc_sha = TryGetLocationSha(fileLocation, cliente)
        fileLocation.Sha = loc_sha

        Try
            fileLocation.Sha = WriteBytes(fileLocation.Path(), loc_sha, content, cliente)
        Catch ex As AggregateException
            Throw ex.RelevantException
        End Try
    End Sub

    ''' <summary>
    ''' Writes through the low-level Git data API instead of the contents API: blob, then the branch
    ''' head, then a tree based on the head's tree, then a commit whose parent is that head, and
    ''' finally the branch is moved to the new commit. The sha argument only picks the message.
    ''' </summary>
    Private Function WriteBytes(path As String, sha As String, content As Byte(), client As Octokit.GitHubClient) As String
        Dim content64 = Convert.ToBase64String(content)
        Dim mensaje As String = Nothing
        If sha.IsNotNullOrEmpty Then
            mensaje = Language.Literals.EditedFileParameterBetweenAccents.Formato(path)
        Else
            mensaje = Language.Literals.CreatedFileParameterBetweenAccents.Formato(path)
        End If

        ' Create a blob to hold the new file
        ' https://developer.github.com/v3/git/blobs/
        Dim newBlob = New Octokit.NewBlob With {.Content = content64, .Encoding = Octokit.EncodingType.Base64}
        Dim blob = client.Git.Blob.Create(Me.RepositoryOwner, Me.RepositoryName, newBlob).Result
        ' The sha in this response is the one used both for the tree item and for the return
        ' value.
        Dim blobRefLink = client.Connection.Post(Of Octokit.BlobReference)(Octokit.ApiUrls.Blobs(Me.RepositoryOwner, Me.RepositoryName), newBlob, Nothing, Nothing, TimeSpan.FromMinutes(3)).Result
        Dim blobRef = blobRefLink.Body

        ' Read the Git Refrence for the branch (couldn't find a better way to do this)
        ' https://developer.github.com/v3/git/refs/
        Dim masterRef = client.Git.Reference.Get(Me.RepositoryOwner, Me.RepositoryName, $"heads/{Me.Branch}").Result

        ' Make a commit on that reference
        ' https://developer.github.com/v3/git/commits/
        Dim baseTreeCommit = client.Git.Commit.Get(Me.RepositoryOwner, Me.RepositoryName, masterRef.Object.Sha).Result

        ' Create a tree with the new blob
        ' A tree is kind of like a directory in git terms and allows you to specify the path for your blob
        ' https://developer.github.com/v3/git/trees/
        Dim newTree = New Octokit.NewTree With {
            .BaseTree = baseTreeCommit.Tree.Sha
        }
        ' Mode 100644 marks a regular non-executable file; because BaseTree is set, every other
        ' path in the branch carries over unchanged and only this path is replaced or added.
        newTree.Tree.Add(New Octokit.NewTreeItem With {
            .Path = path,
            .Mode = "100644",
            .Type = Octokit.TreeType.Blob,
            .Sha = blobRef.Sha
        })
        Dim tree = client.Git.Tree.Create(Me.RepositoryOwner, Me.RepositoryName, newTree).Result

        ' Commit the new tree
        ' https://developer.github.com/v3/git/commits/
        Dim newCommit = New Octokit.NewCommit(mensaje, tree.Sha, masterRef.Object.Sha)
        Dim commit = client.Git.Commit.Create(Me.RepositoryOwner, Me.RepositoryName, newCommit).Result

        ' Update the reference with the new commit
        ' https://developer.github.com/v3/git/refs/
        Dim updateReference = New Octokit.ReferenceUpdate(commit.Sha)
        Dim reference = client.Git.Reference.Update(Me.RepositoryOwner, Me.RepositoryName, $"heads/{Me.Branch}", updateReference).Result

        ' Returns the blob sha rather than the commit sha, since the blob sha is what a contents
        ' listing reports for the file and what later reads and deletes need.
        Return blobRef.Sha
    End Function

    ''' <summary>
    ''' Same sequence as WriteBytes: the looked-up sha decides between update and create, and the
    ''' returned content sha replaces it on the location.
    ''' </summary>
    Public Sub WriteText(fileLocation As GitHubFileLocation, content As String) Implements IDriveFileWritable.WriteText
        Dim cliente = CreateClient()
        Dim loc_sha = TryGetLocationSha(fileLocation, cliente)
        fileLocation.Sha = loc_sha

        Try
            fileLocation.Sha = WriteText(fileLocation.Path(), loc_sha, content, cliente)
        Catch ex As AggregateException
            Throw ex.RelevantException
        End Try
    End Sub

    Private Function WriteText(path As String, sha As String, content As String, client As Octokit.GitHubClient) As String
        Dim contents = client.Repository.Content
        Dim result As Threading.Tasks.Task(Of Octokit.RepositoryContentChangeSet)
        ' An update must carry the current sha, so a missing sha means the file is created
        ' instead.
        If sha.IsNotNullOrEmpty Then
            Dim update = New Octokit.UpdateFileRequest(Language.Literals.EditedFileParameterBetweenAccents.Formato(path), content, sha, Me.Branch, True)
            result = contents.UpdateFile(Me.RepositoryOwner, Me.RepositoryName, path, update)
        Else
            Dim create = New Octokit.CreateFileRequest(Language.Literals.CreatedFileParameterBetweenAccents.Formato(path), content, Me.Branch, True)
            result = contents.CreateFile(Me.RepositoryOwner, Me.RepositoryName, path, create)
        End If
        Return result.Result.Content.Sha
    End Function

    Public Function ReadAllBytes(location As GitHubFileLocation) As Byte() Implements IDriveFileWritable.ReadAllBytes
        Dim resultado As Byte() = Nothing
        ' The lookup and the download run inside the lambda given to SessionInformation.Add under
        ' a label naming the location; resultado, captured by the lambda, stays Nothing when no
        ' sha is found.
        Sql.SessionInformation.Add($"Download from GIT: {location.Localizator}", Sub()
                                                                                    Dim client = CreateClient()
                                                                                    ' This overload throws when the file is absent.
                                                                                    location.Sha = GetLocationSha(location, client)
                                                                                    If location.Sha.IsNotNullOrEmpty() Then
                                                                                        resultado = ReadAllBytes(location.Sha, client)
                                                                                    End If
                                                                                End Sub)
        Return resultado
    End Function

    Private Function ReadAllBytes(sha As String, client As Octokit.GitHubClient) As Byte()
        Dim result = DownloadBlob(sha, client)
        ' The blob API returns the content as base64 split across lines, so the lines are joined
        ' into one string before decoding.
        Return Sql.DecodeBytesBase64(String.Join(String.Empty, result.Content.Lineas()))
    End Function

    Private Function ReadString(sha As String, client As Octokit.GitHubClient) As String
        Return ReadAllBytes(sha, client).GetString()
    End Function

    Private Function DownloadBlob(sha As String, client As Octokit.GitHubClient) As Octokit.Blob
        Return client.Git.Blob.Get(Me.RepositoryOwner, Me.RepositoryName, sha).Result
    End Function


    ''' <summary>
    ''' Passes False as the fallback value to CoreModule.Try around Exists.
    ''' </summary>
    Function TryExists(location As IRelativePathLocation) As Boolean
        Return CoreModule.Try(Function() Exists(location), False)
    End Function

    Function Exists(location As IRelativePathLocation) As Boolean
        Dim resultado As Boolean
        Dim client = CreateClient()
        If location.IsRoot Then
            resultado = GetFiles(client, location.ParentDirectory(), IO.SearchOption.TopDirectoryOnly) IsNot Nothing
        Else
            ' A path that is not found gives Nothing here, and so False.
            resultado = TryGetLocationSha(location, client).IsNotNullOrEmpty()
        End If
        Return resultado
    End Function

    ''' <summary>
    ''' Goes through TryGetLocationSha, so callers get Nothing instead of an exception when the file
    ''' cannot be found.
    ''' </summary>
    Function GetLocationSha(location As IRelativePathLocation) As String Implements IDriveFileWritable.GetLocationSha
        Return TryGetLocationSha(location, CreateClient())
    End Function

    Private Function GetLocationSha(location As IRelativePathLocation, client As Octokit.GitHubClient) As String
        ' The contents API has no single-file sha lookup here, so the parent directory is listed
        ' one level deep and the entry is matched on path with trailing slashes trimmed on both
        ' sides; "docs/" and "docs" therefore match.
        Dim result As Octokit.RepositoryContent = GetFiles(client, location.ParentDirectory(), IO.SearchOption.TopDirectoryOnly).FirstOrDefault(Function(c) c.Path().TrimFinalSlash() = location.Path.TrimFinalSlash())
        If result Is Nothing Then Throw New SydadexException(String.Format(Language.Literals.FileNotFoundParameter, location.Path))
        Return result.Sha
    End Function

    ''' <summary>
    ''' Any failure, including a missing file or a failed request, is passed to ExcepcionSilenciosa
    ''' and turned into Nothing.
    ''' </summary>
    Private Function TryGetLocationSha(location As IRelativePathLocation, client As Octokit.GitHubClient) As String
        Try
            Return GetLocationSha(location, client)
        Catch ex As Exception
            ex.ExcepcionSilenciosa()
            Return Nothing
        End Try
    End Function

    Function GetFiles() As IEnumerable(Of IFileLocation) Implements IDrive.GetFiles
        Return GetFiles(Nothing, String.Empty, IO.SearchOption.AllDirectories)
    End Function

    Function GetFiles(dir As GitHubDirectoryLocation, pattern As String, mode As IO.SearchOption) As IEnumerable(Of IFileLocation)
        ' Directories are dropped and the remaining paths filtered by the wildcard pattern, so
        ' with AllDirectories this yields every matching file in the subtree.
        Return GetFiles(CreateClient(), dir, mode).Where(Function(content) content.Type() <> Octokit.ContentType.Dir AndAlso content.Path().MatchWildCards(pattern)).Select(Function(content) CreateFileLocation(content.Path())).ToList()
    End Function

    ''' <summary>
    ''' Lists only the immediate child directories.
    ''' </summary>
    Function GetDirectories(dir As GitHubDirectoryLocation) As IEnumerable(Of IDirectoryLocation)
        Return GetFiles(CreateClient(), dir, IO.SearchOption.TopDirectoryOnly).Where(Function(content) content.Type() = Octokit.ContentType.Dir).Select(Function(content) CreateDirectoryLocation(content.Path())).ToList()
    End Function

    Function GenerateAccessiblePath(dir As GitHubDirectoryLocation) As AccessiblePath
        Return GetFiles(CreateClient(), dir, IO.SearchOption.AllDirectories).Select(Function(content) content.UsablePath()).ToAccessiblePath()
    End Function

    Private Function GetFiles(client As Octokit.GitHubClient, dir As GitHubDirectoryLocation, Optional recursive As IO.SearchOption = IO.SearchOption.AllDirectories) As IEnumerable(Of Octokit.RepositoryContent)
        ' A Nothing location, a Nothing path or a path of only slashes all fall to the repository
        ' root listing.
        Dim path = dir?.Path?.TrimEnd("/"c)
        Dim result As IReadOnlyList(Of Octokit.RepositoryContent)
        Try
            If path.IsNullOrEmpty Then
                result = client.Repository.Content.GetAllContentsByRef(Me.RepositoryOwner, Me.RepositoryName, Me.Branch).Result
            Else
                result = client.Repository.Content.GetAllContentsByRef(Me.RepositoryOwner, Me.RepositoryName, path, Me.Branch).Result
            End If
        Catch ex As AggregateException
            Throw ex.RelevantException
        End Try

        Dim resultado = New List(Of Octokit.RepositoryContent)
        For Each elem In result
            resultado.Add(elem)
            ' Recursion is depth first and each directory entry is added before its own contents;
            ' a root holding "a.txt" and folder "d" with "d/b.txt" yields a.txt, d, d/b.txt in
            ' that order, with one extra request per folder.
            If elem.Type = Octokit.ContentType.Dir AndAlso recursive = IO.SearchOption.AllDirectories Then
                resultado.AddRange(GetFiles(client, CreateDirectoryLocation(elem.Path), IO.SearchOption.AllDirectories))
            End If
        Next
        Return resultado
    End Function

    ''' <summary>
    ''' Builds a new client on each call from the shared product header and the drive's current
    ''' credentials.
    ''' </summary>
    Private Function CreateClient() As Octokit.GitHubClient
        Return ProductHeader.CreateNewClient(Me.CurrentCredentials())
    End Function

    Public Function GetLocation(path As String) As GitHubFileLocation
        Return New GitHubFileLocation(Me, path)
    End Function

End Class
