' Deploy step that publishes the latest recorded release of one product into a subfolder of a
' public directory. It takes the last release item from the database and fetches its setup and
' package files into a backup folder. It then copies them to the target and deletes stale
' installers and packages there. Last, it writes support files, the release's history.json, and a
' last.json of all product versions at the public root.
Imports Sydadex.Sql
Imports System.IO

Public Class DeployToLocalPublicAction
    Inherits DeployAction

    Private ReadOnly ReleaseName As String
    Private ReadOnly PublicDirectory As DirectoryInfo

    ''' <summary>
    ''' Uses the machine's local public directory as the root.
    ''' </summary>
    Sub New(releaseName As String)
        Me.New(releaseName, SydadexDirectories.LocalPublicDirectory)
    End Sub

    Sub New(releaseName As String, publicDirectory As DirectoryInfo)
        MyBase.New()
        Me.ReleaseName = releaseName
        Me.PublicDirectory = publicDirectory
    End Sub

    ''' <summary>
    ''' Computed on every access as the public directory combined with the release name, for example
    ''' public\MyApp for release MyApp.
    ''' </summary>
    ReadOnly Property TargetDirectory As DirectoryInfo
        Get
            Return Me.PublicDirectory.CombineDirectory(Me.ReleaseName)
        End Get
    End Property

    Protected Overrides Sub InvokeDeploy(engine As EngineContext)
        ' The backup root is checked before anything is downloaded or written.
        If SydadexDirectories.SquirrelBaks Is Nothing Then Throw New NotExpectedException
        'QUE AL MENOS HAYA UNO
        Dim releaseItem = Audit.GetLastReleaseItemFromDatabase(Me.ReleaseName)
        If releaseItem Is Nothing Then Throw New NullReferenceException(NameOf(releaseItem))
        If releaseItem.UpdateLocation Is Nothing Then Throw New NullReferenceException(NameOf(releaseItem.UpdateLocation))
        ' Downloads are kept per release under the backup root, so later deploys reuse them
        ' instead of fetching again.
        Dim bakDir = SydadexDirectories.SquirrelBaks.CombineDirectory(ReleaseName)
        If releaseItem.SetupName IsNot Nothing Then
            'por prevencion elimina los exe msi que exceptuen el contenido
            Dim bakSetup = releaseItem.UpdateLocation.ToUri.CombineUrl(releaseItem.SetupName).DownloadIfNotExistsTo(bakDir, Nothing).CopyIfNotExistsTo(Me.TargetDirectory)
            ' Everything except the current setup is removed. For example, with setup App.msi,
            ' every .exe file and every other .msi file in the target is deleted.
            Me.TargetDirectory.GetFiles(NoTranslate("*.exe")).Exclude(bakSetup).DeleteAll()
            Me.TargetDirectory.GetFiles(NoTranslate("*.msi")).Exclude(bakSetup).DeleteAll()
        End If
        If releaseItem.FileName IsNot Nothing Then
            'por prevencion elimina los nupkt que exceptuen el contenido
            Dim bakNupkg = releaseItem.UpdateLocation.ToUri.CombineUrl(releaseItem.FileName).DownloadIfNotExistsTo(bakDir, Nothing).CopyIfNotExistsTo(Me.TargetDirectory)
            ' Removes every .nupkg file in the target except the package just copied.
            Me.TargetDirectory.GetFiles(NoTranslate("*.nupkg")).Exclude(bakNupkg).DeleteAll()
        End If
        AutomaticUpdates.SaveSupportFiles(releaseItem, Me.TargetDirectory)
        'history.json
        Me.TargetDirectory.Combine("history.json").WriteText(Audit.GetHistoryFromDatabase(Me.ReleaseName).JsonSerialize)
        ' last.json sits at the public root and lists all products, so a deploy of any release
        ' rewrites it.
        Me.PublicDirectory.Combine("last.json").WriteText(Audit.GetAllProductVersionFromDatabase().JsonSerialize)

    End Sub

    ''' <summary>
    ''' Text for listing this action, showing the computed target folder.
    ''' </summary>
    Public Overrides Function ShortDescription() As String
        Return NoTranslate($"Public directory: {TargetDirectory.FullName}")
    End Function

End Class
