' Decides whether a newer release exists and how urgently the app should update, then installs it.
' A NuGet package is downloaded to a temp folder, unpacked into an app-<version> folder under the
' Squirrel root, and old versions are pruned. Update.exe is run with an --update argument that
' points at the release feed. ReleaseName ties these steps together: it selects the remote version
' file, the release record and the update URL. A readme explaining manual updating is written next
' to both the new app folder and Update.exe.
Imports Sydadex.Sql

Public MustInherit Class AutomaticUpdates
    Implements Sql.IStatic

    Public Shared ReadOnly Property AutoUpdate As Boolean
        Get
            ' Both conditions are needed: the config setting must allow it, and the running build
            ' must be a Squirrel release.
            Return Config.Common.AutoUpdate AndAlso EntryAssembly.IsSquirrelRelease
        End Get
    End Property

    Public Shared ReadOnly Property ReleaseName As String
        Get
            ' Falls back to the assembly name when the entry assembly has no release name.
            Return If(EntryAssembly.ReleaseName, EntryAssembly.Name)
        End Get
    End Property

    Public Shared ReadOnly Property AvailableUpdateItem As ReleaseItem
        Get
            ' The small version text is checked first, so the full release record is fetched only
            ' when a newer version is listed.
            Dim VersionTxt = TryGetLastVersionTxt()
            Dim CurrentVersion = EntryAssembly.CurrentVersion

            If VersionTxt.IsNewerThan(CurrentVersion) = False Then Return Nothing

            ' Even when a newer version exists, nothing is offered unless this process is the most
            ' recent installed version.
            If EntryAssembly.IsLastVersionInstalled = False Then
                Sql.SessionInformation.Add("No se está ejecutando la versión instalada más reciente.")
                Return Nothing
            End If

            Return TryGetLastReleaseItem()
        End Get
    End Property

    Public Shared Function TryGetLastVersionTxt(Optional releaseName As String = Nothing) As Version

        If releaseName Is Nothing Then releaseName = AutomaticUpdates.ReleaseName
        Return UpdatesWeb.GetLastVersionTxt(releaseName)
    End Function

    Public Shared Function TryGetLastReleaseItem(Optional releaseName As String = Nothing) As ReleaseItem
        If releaseName Is Nothing Then releaseName = AutomaticUpdates.ReleaseName
        Return UpdatesWeb.GetLastReleaseItem(releaseName)
    End Function

    Public Shared Sub DownloadAndUnzipNuget(releaseItem As ReleaseItem)
        UnzipNuget(DownloadNugetToTempDirectory(releaseItem), releaseItem)
    End Sub

    Public Shared Function UnzipNuget(nupkg As IO.FileInfo, releaseItem As ReleaseItem, Optional progress As Sql.DownloadProgress = Nothing) As IO.DirectoryInfo
        Dim Version = releaseItem.Version.TryToVersion
        ' The target folder is named app-<three-part version> from the release item's version
        ' string.
        Dim AppDir = SydadexDirectories.SquirrelRoot.CombineDirectory($"app-{Version.Version3}".NoTranslate())
        nupkg.UnzipNugetTo(AppDir, progress)
        AppDir.Combine("readme.txt").WriteText(Readme)
        ' Pruning runs after every unpack, so the newly unpacked version takes part in the
        ' ordering.
        DeleteOldInstalledVersions()
        Return AppDir
    End Function

    Public Shared Sub DeleteOldInstalledVersions()

        ' Only folders whose names TryToVersion can parse are considered. They are sorted newest
        ' first, and all but the six newest are deleted. For example, eight such folders means the
        ' two oldest are removed. Other folders are left alone.
        Dim List = SydadexDirectories.SquirrelRoot.
            GetDirectories.
            Select(Function(d) New With {d, .v = d.Name.TryToVersion}).
            Where(Function(a) a.v IsNot Nothing).
            OrderByDescending(Function(a) a.v).
            Select(Function(a) a.d).
            Skip(6).
            ToList

        For Each Dir In List
            Dir.TryDelete
            ' A log entry is written only when the folder is actually gone after the attempt.
            If Dir.ExistsNow = False Then
                Sql.SessionInformation.Add($"Directorio eliminado ({Dir.FullName})")
            End If
        Next

    End Sub


    Public Shared Function DownloadNugetToTempDirectory(releaseItem As ReleaseItem, Optional progress As Sql.DownloadProgress = Nothing) As IO.FileInfo

        Dim Url = Uris.UpdateBase.CombineUrl($"{releaseItem.ReleaseName}/{releaseItem.FileName}")
        ' Packages are stored in the temp directory under UPDATES\<release name>, one folder per
        ' release.
        Dim LocalDir = SydadexDirectories.TempDirectory.CombineDirectory($"UPDATES\{releaseItem.ReleaseName}".NoTranslate)
        Url.DownloadIfNotExistsTo(LocalDir, progress)

        Dim nupkg = LocalDir.Combine(releaseItem.FileName)

        ' The file is checked after the download step, so a download that produced nothing raises
        ' FileNotFoundException with the expected path.
        If nupkg.Exists = False Then Throw New IO.FileNotFoundException(nupkg.FullName)

        If progress IsNot Nothing Then progress.WriteLog(String.Format(Language.Literals.CreatedParameter, nupkg.FullName.EntrecomillaDoble))

        SaveSupportFiles(releaseItem, LocalDir)

        Return nupkg
    End Function

    Public Shared Function SaveSupportFiles(releaseItem As ReleaseItem, targetDir As IO.DirectoryInfo) As IO.DirectoryInfo

        ' The Squirrel RELEASES line is written only when the item names a package file; last.json
        ' and last.txt are always written.
        If releaseItem.FileName IsNot Nothing Then targetDir.Combine("RELEASES").WriteText(releaseItem.SquirrelLine)

        targetDir.Combine(Audit.LastJson).WriteText(releaseItem.JsonSerialize)
        targetDir.Combine(Audit.LastTxt).WriteText(releaseItem.Version)

        Return targetDir
    End Function

    Public Shared ReadOnly Property UpdateNow As Boolean
        Get
            ' Any one condition is enough. For example, a build published 31 days ago must update
            ' now even if it has not expired.
            Return EntryAssembly.ImmediateUpdate OrElse
                CurrentVersionIsExpired OrElse
                EntryAssembly.PublicationDate.DaysAgo > 30
        End Get
    End Property

    Public Shared ReadOnly Property CurrentVersionIsExpired As Boolean
        Get
            Return EntryAssembly.VersionExpirationDate < Date.Now
        End Get
    End Property

    Public Shared ReadOnly Property CurrentVersionIsAlmostExpired As Boolean
        Get
            ' True when fewer than 45 days are left before the version's expiration date.
            Return EntryAssembly.VersionExpirationDate.DaysPending < 45
        End Get
    End Property


    Public Shared Sub TryExecuteUpdateExe(progress As NugetDownloadProgress)
        Dim UpdateExe = Files.UpdateExe
        ' Without Update.exe, the reason is logged and no update is attempted.
        If UpdateExe Is Nothing Then
            Sql.SessionInformation.Add(Language.Literals.TheUpdateHasNotBeenExecutedBecauseTheCurrentInstallationIsNotCorrectDotCheckIfTheUpdateExeFileExists)
            Return
        End If
        Dim Argument = UpdateArgument

        Try
            Sql.SessionInformation.Add(String.Format(Language.Literals.UpdatingColonParameterParameter, UpdateExe.FullName, Argument))
            ' The readme is written before Update.exe starts, so it is in place even if the start
            ' fails.
            UpdateExe.Directory.Combine("readme.txt").WriteText(Readme)
            UpdateExe.Start(Argument, CType(progress, Sql.SimpleLog))
        Catch ex As Exception
            ' Failures are reported to the progress log when one is given, then passed to
            ' ExcepcionSilenciosa.
            If progress IsNot Nothing Then progress.WriteLog(ex.FullMessage)
            ex.ExcepcionSilenciosa
        End Try
    End Sub


    Public Shared ReadOnly Property Readme As String
        Get

            Dim Builder As New Text.StringBuilder
            Builder.AppendTitleLine(Language.Literals.InformationAboutTheUpdatesAllUpperCase)
            Builder.AppendLine()
            Builder.AppendParagraph(String.Format(Language.Literals.ParameterWillBeUpdatedAutomaticallyWhenNeedIt, EntryAssembly.File.NameWithoutExtension))
            Builder.AppendParagraph(Language.Literals.IfAutomaticUpdatesNotWorkYouCanFindInformationInTheFileSquirrelSetupLogBetweenQuotes)
            Builder.AppendParagraph(Language.Literals.YouCanAlsoTryToUpdateTheProgramByRunningTheFollowingCommandColon)
            ' Gives the exact command line: the quoted Update.exe path followed by UpdateArgument.
            Builder.AppendParagraph($"{Files.UpdateExe?.FullName.EntrecomillaDoble()} {UpdateArgument}")

            Return Builder.ToString
        End Get
    End Property

    Private Shared ReadOnly Property UpdateArgument As String
        Get
            ' For example, --update=<update base>/<release name>, the same feed that Squirrel
            ' reads.
            Return $"--update={Uris.UpdateBase.CombineUrl(ReleaseName).ToString}".NoTranslate
        End Get
    End Property
End Class
