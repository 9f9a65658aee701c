' Stores the registered-job list under the key "RegisteredJobs" in the jobs configuration file and
' looks up one job by name.
Imports Crono.Sql

Public MustInherit Class JobsConfiguration

    Protected Sub New()
    End Sub

    Public Shared Property RegisteredJobs As IEnumerable(Of IRegisteredJob)
        Get
            Return Files.JobsConfiguration.GetValue(Of IEnumerable(Of IRegisteredJob))(Nothing, "RegisteredJobs")
        End Get
        Set(value As IEnumerable(Of IRegisteredJob))
            Files.JobsConfiguration.SetValue(Of IEnumerable(Of IRegisteredJob))(value, "RegisteredJobs")
        End Set
    End Property

    Public Shared Function GetJobByName(name As String) As IRegisteredJob
        ' A missing list is treated as empty, giving Nothing; with duplicate names the first
        ' listed job is returned.
        Return RegisteredJobs.EmptyIfNull.FirstOrDefault(Function(job) job.Name.EsEquivalente(name))
    End Function

End Class
