' Builds one audit session per process, describing the device, user, runtime and release, and
' sends it as JSON to the audit service. The session is filled in once, in the shared constructor,
' before any member is used. PostSession adds the release's database id and checks the
' emergency-stop flag before posting. The remaining functions read release records from the same
' service under "releases/" paths and return Nothing when a request fails.
Imports System.Threading.Tasks
Imports Sydadex.API
Imports Sydadex.Sql

Public MustInherit Class Audit
    Implements Sql.IStatic

    Public Const ReleasesName = "RELEASES"
    ''' <summary>
    ''' File names that AutomaticUpdates.SaveSupportFiles writes next to a downloaded package.
    ''' </summary>
    Public Const LastJson = "last.json"
    Public Const HistoryJson = "history.json"
    Public Const LastTxt = "last.txt"

    Public Shared Property Session As AuditSession

    Public Shared ReadOnly Property SessionUri As Uri
        Get
            Return Uris.AuditService.CombineUrl("session")
        End Get
    End Property

    Shared Sub New()
        ' The session GUID is created once per process, so every post from this process carries
        ' the same identifier.
        Session = New AuditSession With {
            .SessionGuid = Sql.Maths.CreateGuid(12),
            .CreationDate = Date.Now,
            .DeviceGuid = Device.DeviceGuid,
            .UserName = Sql.CurrentDomain.WindowsUserName,
            .Domain = Environment.UserDomainName,
            .MachineName = Environment.MachineName,
            .NetCoreVersion = Device.NetCoreVersion.ToString(),
            .ReleaseName = EntryAssembly.ReleaseName,
            .ReleaseVersion = EntryAssembly.AssemblyVersion.DisplayString,
            .ApplicationName = EntryAssembly.AssemblyName,
            .ApplicationVersion = EntryAssembly.AssemblyVersion.ToString(),
            .TimeZoneIanaCode = Device.IanaCode
        }

    End Sub

    Public Shared Sub TryPostSession()

        Sql.Try(Sub()
                    ' TryPostSession returns immediately; PostSession runs on a thread-pool thread
                    ' so network calls do not block the caller.
                    Task.Run(AddressOf PostSession)
                End Sub)
    End Sub

    Public Shared Sub PostSession()

        ' The work is registered with SessionInformation under the key "Audit".
        Sql.SessionInformation.Add("Audit", Sub()
                                                    ' Sessions are posted only for production builds.
                                                    If EntryAssembly.IsProduction Then
                                                        Dim ReleaseItem = GetAuditReleaseVersion(Session.ReleaseName, Session.ReleaseVersion)
                                                        If ReleaseItem IsNot Nothing Then
                                                            ' IdRelease must be set before the JSON is
                                                            ' serialized below, or the posted session will not
                                                            ' carry the release id.
                                                            Session.IdRelease = ReleaseItem.IdRelease
                                                            If ReleaseItem.EmergencyStop Then
                                                                ' A release flagged for emergency stop adds a
                                                                ' timestamp line to the emergency-stop file.
                                                                Files.EmergencyStop.AddLine(Date.Now.ToIsoFormatWithTime)
                                                            End If
                                                        End If

                                                        SessionUri.HttpPost(Session.JsonSerialize)
                                                    End If
                                                End Sub)
    End Sub


    Public Shared Function GetAuditReleaseVersion(releaseName As String, version As Version) As ReleaseItem

        ' Both overloads build the same URL, because the Version is reduced to its DisplayString
        ' first.
        Return GetAuditReleaseVersion(releaseName, version.DisplayString)
    End Function

    Public Shared Function GetAuditReleaseVersion(releaseName As String, version As String) As ReleaseItem
        Try
            Return Uris.AuditService.CombineUrl($"releases/{releaseName}/{version}").DownloadJson(Of ReleaseItem)
        Catch ex As Exception
            Return Nothing
        End Try

    End Function

    Public Shared Function GetLastReleaseItemFromDatabase(releaseName As String) As ReleaseItem
        Return GetFromDatabase(Of ReleaseItem)($"releases/last/{releaseName}")
    End Function

    Public Shared Function GetHistoryFromDatabase(releaseName As String) As IEnumerable(Of ReleaseItem)
        Return GetFromDatabase(Of IEnumerable(Of ReleaseItem))($"releases/{releaseName}".NoTranslate())
    End Function

    Public Shared Function GetAllProductVersionFromDatabase() As IEnumerable(Of AuditProduct)
        ' The trailing slash requests the listing of every product, not a single release name.
        Return GetFromDatabase(Of IEnumerable(Of AuditProduct))("releases/")
    End Function

    Public Shared Function GetFromDatabase(Of T)(path As String) As T
        Return Uris.AuditService.CombineUrl(path).TryDownloadJson(Of T)
    End Function
End Class
