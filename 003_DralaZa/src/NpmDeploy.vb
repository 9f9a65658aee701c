' Provides deploy steps for an npm front end. NpmRunBuildAction runs "npm run build", waits for
' dist\index.html and checks that dist is flat with five files. It then reparses each HTML file as
' XML and writes it back. NpmCopyResultAction copies the top-level files of a source folder to a
' target, optionally stripping the body attributes of index.html. NpmCommitAction stages and
' commits everything in a git folder.
Imports ValmeZo
Imports Sydadex.Sql

Public Class NpmCommitAction : Inherits DeployAction
    Private ReadOnly Directory As IO.DirectoryInfo
    Public Sub New(gitDirectory As IO.DirectoryInfo)
        Me.Directory = gitDirectory
    End Sub
    Protected Overrides Sub InvokeDeploy(engine As EngineContext)
        Me.Directory.StageAll
        Me.Directory.Commit("Publicado")
    End Sub
    Public Overrides Function ShortDescription() As String
        Return "Commit all"
    End Function
End Class
Public Class NpmCopyResultAction : Inherits DeployAction
    Private ReadOnly SourceDirectory As IO.DirectoryInfo
    Private ReadOnly TargetDirectory As IO.DirectoryInfo
    Public Property CleanBodyConfig As Boolean
    Public Sub New(source As IO.DirectoryInfo, target As IO.DirectoryInfo, cleanBody As Boolean)
        Me.SourceDirectory = source
        Me.TargetDirectory = target
        Me.CleanBodyConfig = cleanBody
    End Sub
    Protected Overrides Sub InvokeDeploy(engine As EngineContext)
        For Each f In Me.SourceDirectory.GetFiles
            ' Only index.html, and only when CleanBodyConfig is set, is parsed as XML, has its
            ' body attributes removed and is written to the target; other files are copied as they
            ' are.
            If f.Name = "index.html" AndAlso Me.CleanBodyConfig Then
                Dim x = f.ReadAllText.ToXml.RemoveEmptyDocumentTypeDeclaration
                x.Root.GetChild("body").RemoveAttributes()
                Me.TargetDirectory.Combine(f.Name).WriteText(x.ToString)
            Else
                f.CopyToDirectory(Me.TargetDirectory)
            End If
        Next
    End Sub
    Public Overrides Function ShortDescription() As String
        Return "Copy to: " & Me.TargetDirectory.Name
    End Function
End Class
Public Class NpmRunBuildAction : Inherits DeployAction
    Public ReadOnly Package As NpmPackageJson

    Public Sub New(pack As NpmPackageJson)
        Me.Package = pack
    End Sub

    Protected Overrides Sub InvokeDeploy(engine As EngineContext)
        Dim directory = Me.Package.File.Directory
        Dim dist = Me.Package.DistDirectory
        ' Deleting dist first ensures that the existence and count checks below only see this
        ' build's output.
        dist.DeleteIfExists()
        Dim index = dist.Combine("index.html")
        Dim now = DateTime.Now
        Me.DeployEnvironment.Npm.Start("run build")
        ' Polling stops when index.html exists or now.SecondsElapsed(2) exceeds 40; a timeout is
        ' not an error itself, since the checks below decide success after a further 3-second
        ' pause.
        ExtensionesDeSystemAction.WaitUntilTrue(Function() index.ExistsNow Or now.SecondsElapsed(2) > 40)
        System.Threading.Thread.Sleep(3000)
        If Not dist.ExistsNow Then Throw New NotExpectedException("No se ha compilado el proyecto")
        ' The output must be flat with exactly five files; any other shape stops the deploy.
        If dist.GetDirectories.Count <> 0 Then Throw New NotExpectedException("No debería haber ninguna carpeta")
        If dist.GetFiles.Count <> 5 Then Throw New NotExpectedException("Deberia tener exactamente 5 ficheros")
        For Each d In dist.GetFiles("*.html")
            ' Stylesheet link tags are closed so the HTML parses as XML, then each file is
            ' overwritten with the reserialized document.
            Dim g = d.ReadAllText.Replace("rel=""stylesheet"">", "rel=""stylesheet"" />").ToXml.RemoveEmptyDocumentTypeDeclaration
            d.WriteText(g.ToString)
        Next
    End Sub
    Public Overrides Function ShortDescription() As String
        Return "npm run build"
    End Function
End Class
