''' <summary>
''' Where the remote services are reached: the S3 (and SES) service URL and the GitHub API address.
''' The environment variables are read (SYDADEX_AWS_SERVICE_URL, then the AWS SDK's
''' AWS_ENDPOINT_URL_S3 / AWS_ENDPOINT_URL; SYDADEX_GITHUB_API_URL); with none of them the clients
''' use the services' own addresses.
''' </summary>
Public NotInheritable Class RemoteServicesSettings

    Private Sub New()
    End Sub

    ''' <summary>
    ''' The ServiceURL given to the Amazon clients (e.g. http://127.0.0.1:5000 for a local S3), or
    ''' Nothing for the regional AWS endpoints.
    ''' </summary>
    Public Shared ReadOnly Property AmazonServiceUrl As String
        Get
            For Each variable As String In {"SYDADEX_AWS_SERVICE_URL", "AWS_ENDPOINT_URL_S3", "AWS_ENDPOINT_URL"}
                Dim value = Environment.GetEnvironmentVariable(variable)
                If Not String.IsNullOrWhiteSpace(value) Then Return value
            Next
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' The base address of the GitHub API the Octokit clients talk to.
    ''' </summary>
    Public Shared ReadOnly Property GitHubApiUrl As Uri
        Get
            Dim value = Environment.GetEnvironmentVariable("SYDADEX_GITHUB_API_URL")
            If Not String.IsNullOrWhiteSpace(value) Then Return New Uri(value)
            Return Octokit.GitHubClient.GitHubApiUrl
        End Get
    End Property

End Class
