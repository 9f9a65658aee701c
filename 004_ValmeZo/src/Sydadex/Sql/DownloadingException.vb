Namespace Global.Sydadex.Sql

    ''' <summary>
    ''' The transfer of a download broke off (connection lost, timeout): the server may not have
    ''' answered with an error at all.
    ''' </summary>
    Public Class DownloadingException
        Inherits SydadexException

        Public Sub New(uri As Uri, innerException As Exception)
            MyBase.New($"{uri}: {innerException?.Message}", innerException, False)
            Me.Uri = uri
        End Sub

        ''' <summary>
        ''' The address being downloaded.
        ''' </summary>
        Public ReadOnly Property Uri As Uri

    End Class

End Namespace
