' Keeps startup history across sessions: Read loads saved data or starts fresh, OnStartup bumps
' overall and per-version counters, then saves. A per-version record is created the first time the
' running version is asked for, and its first startup triggers upgrade procedures.
Imports Sydadex.Sql

<SDL("HISTORIC VERSION", SerializationModes.Attributes)>
Public Class HistoricVersion

    Public Property Version As Version
    Public Property FirstStartupDate As Date
    Public Property LastStartupDate As Date
    Public Property StartupsCount As Integer

    Public Function IsCurrent() As Boolean
        Return Version.IsEqualVersion(EntryAssembly.CurrentVersion)
    End Function
End Class

Public Class History
    Implements IHistory

    Public Property LastSessionGuid As String Implements IHistory.LastSessionGuid
    Public Property FirstStartupDate As Date Implements IHistory.FirstStartupDate
    Public Property LastStartupDate As Date Implements IHistory.LastStartupDate
    Public Property StartupsCount As Integer Implements IHistory.StartupsCount
    Public Property InstalledVersions As IEnumerable(Of HistoricVersion) Implements IHistory.InstalledVersions

    Public Shared Function Read() As History
        Dim h = Files.HistoryData.TrySydadexDeserialize(Of History)
        If h Is Nothing Then
            ' With no readable saved data, history starts now with zero counts.
            h = New History With {.FirstStartupDate = Now}
        End If
        h.LastSessionGuid = Maths.SessionGuid
        Return h
    End Function

    Public Sub Save()
        Files.HistoryData.TryWriteText(Me.SydadexSerialize(Of History)())
        ' The running version's display string is also written to its own file.
        Files.CurrentVersion.TryWriteText(EntryAssembly.CurrentVersion.DisplayString)
    End Sub

    Public ReadOnly Property CurrentVersion As HistoricVersion
        Get
            Dim v = InstalledVersions.EmptyIfNull.Where(Function(x) x.IsCurrent).FirstOrDefault
            If v Is Nothing Then
                v = New HistoricVersion With {
                    .Version = EntryAssembly.CurrentVersion,
                    .FirstStartupDate = Now
                }
                ' Appends the new record, so later reads in this run find it via IsCurrent.
                InstalledVersions = InstalledVersions.Attach(v)
            End If
            Return v
        End Get
    End Property

    Public Sub OnStartup()
        LastStartupDate = Now
        StartupsCount += 1

        CurrentVersion.LastStartupDate = Now
        CurrentVersion.StartupsCount += 1

        Save()

        ' A count of 1 means this version's first startup. Upgrade runs only after Save has
        ' written the new counts.
        If CurrentVersion.StartupsCount = 1 Then
            UpgradeProcedures.Upgrade()
        End If
    End Sub


End Class
