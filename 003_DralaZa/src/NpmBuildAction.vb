Imports System.IO
Imports ValmeZo
Imports Sydadex.Sql

''' <summary>
''' Builds the npm project of Directory: steps up the build number of its package.json version,
''' runs "npm run build" and, when Target is set, copies the result there and commits it when
''' Target is inside a git repository.
''' </summary>
<SDL("NPM BUILD")>
<Category("Deploy")>
Public Class NpmBuildAction
    Inherits DeployAction
    Implements INpmBuildAction

    Public Property Directory As DirectoryInfo Implements INpmBuildAction.Directory
    Public Property Target As DirectoryInfo Implements INpmBuildAction.Target

    Public ReadOnly Property Package As NpmPackageJson
        Get
            Return New NpmPackageJson(Directory.Combine("package.json"))
        End Get
    End Property

    Protected Overrides Sub InvokeDeploy(engine As EngineContext)
        If Directory Is Nothing Then Throw New NullReferenceException(NameOf(Directory))
        ' npm runs the scripts of the package.json of the current folder.
        Directory.SetAsCurrent()
        SubActions.Execute(engine)
    End Sub

    Protected Overrides Iterator Function CreateActions() As IEnumerable(Of EngineAction)
        Dim pack = Package
        Yield New TaskAction(Sub(engine) StepVersion(pack), "npm version")
        Yield New NpmRunBuildAction(pack)
        If Target IsNot Nothing Then
            Yield New NpmCopyResultAction(pack.DistDirectory, Target, True)
            If Target.GitDirectory IsNot Nothing Then Yield New NpmCommitAction(Target)
        End If
    End Function

    ''' <summary>
    ''' 1.2.3 becomes 1.2.4 in package.json.
    ''' </summary>
    Public Shared Sub StepVersion(pack As NpmPackageJson)
        Dim v = pack.Version
        pack.Version = New Version(v.Major, v.Minor, Math.Max(v.Build, 0) + 1)
        pack.Save()
    End Sub

    Public Overrides Function ShortDescription() As String
        Return $"npm build: {Directory?.Name}"
    End Function

End Class
