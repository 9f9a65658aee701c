Namespace Global.Sydadex.Sql

    ''' <summary>
    ''' The progress of downloading and unzipping an update package.
    ''' </summary>
    Public Class NugetDownloadProgress
        Inherits DownloadProgress

        Public Sub New(handler As Action(Of DownloadProgress))
            MyBase.New(handler)
        End Sub

        ''' <summary>
        ''' The version being downloaded.
        ''' </summary>
        Public Property LastVersionAvailable As Version

    End Class

End Namespace
