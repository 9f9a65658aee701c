Imports ValmeZo
Imports ValmeZo.Language

Namespace Paneles
Partial Public Class PanelSelectRegisteredJob

    ''' <summary>
    ''' Offers the registered jobs, the one named <paramref name="selectedJobName"/> chosen first
    ''' (no job when the name is not registered).
    ''' </summary>
    Private Sub New(selectedJobName As String)
        MyBase.New(Literals.SelectTheJob)
        InitializeComponent()
        RegisteredJobs = JobsConfiguration.RegisteredJobs.EmptyIfNull.ToList
        InitialSelected = RegisteredJobs.FirstOrDefault(Function(j) String.Equals(j.Name, selectedJobName, StringComparison.OrdinalIgnoreCase))
        SelectedJob = InitialSelected
        DataContext = New Clon(Me)
    End Sub

End Class
End Namespace
