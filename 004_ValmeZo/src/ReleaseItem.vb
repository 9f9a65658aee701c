Imports System.IO
Imports System.Security.Cryptography
Imports Sydadex.Sql

''' <summary>
''' Información completa de una versión del producto <see cref="Sydadex.SDL.Core.SDLServer"></see>
''' </summary>
Public Class ReleaseItem
    Public Property IdRelease As Integer?
    Public Property ReleaseName As String
    Public Property ProductDescription As String
    Public Property ReleaseDescription As String
    Public Property Version As String
    Public Property MajorVersion As Integer?
    Public Property MinorVersion As Integer?
    Public Property [Date] As Date?
    Public Property StartDate As Date?
    Public Property ExpirationDate As Date?
    Public Property ReleaseMode As String
    Public Property SetupName As String
    Public Property SetupUri As String
    Public Property UpdateLocation As String
    Public Property Hash As String
    Public Property FileName As String
    Public Property Length As Integer?
    Public Property EmergencyStop As Boolean
    ''' <summary>
    ''' Space-separated hash, file name and length; for Hash AB12, FileName App-1.2.3-full.nupkg and
    ''' Length 5120 it gives "AB12 App-1.2.3-full.nupkg 5120", and a missing Length leaves an empty
    ''' last field.
    ''' </summary>
    Public Function SquirrelLine() As String
        Return String.Format("{0} {1} {2}", Me.Hash, Me.FileName, Me.Length)
    End Function

    Public Function SystemVersion() As Version
        Return Me.Version.TryToVersion
    End Function

    ''' <summary>
    ''' Example: ReleaseName App and a Version3 of 1.2.3 give App-1.2.3-full.nupkg, appended to
    ''' UpdateLocation.
    ''' </summary>
    Public Function NugetFileUrl() As Uri
        Dim nupkgName As String = $"{ReleaseName}-{SystemVersion.Version3}-full.nupkg".NoTranslate
        Return UpdateLocation.ToUri.CombineUrl(nupkgName)
    End Function

    ''' <summary>
    ''' Keeps packages in a temp "Update Downloads" folder and reuses a file already there only when
    ''' its size and hash both check out; otherwise it downloads again.
    ''' </summary>
    Public Function Download() As FileInfo
        Dim dir = TempDirectory.CombineDirectory("Update Downloads")
        dir.CreateIfNotExists
        Dim destino = dir.Combine(NugetFileUrl.GetFilename)
        If destino.Exists Then     'Ya se bajó?

            Dim size = destino.Length
            Dim expected_len = Me.Length

            ' With no expected Length the size test is skipped and only the hash decides.
            If Not expected_len.HasValue OrElse size = expected_len Then
                If HashMatches(destino) Then Return destino
            End If
        End If

        ' The timeout is one minute, that is 60000 milliseconds.
        NugetFileUrl.DownloadTo(destino, CInt((1).MinutesToTimeSpan.TotalMilliseconds))

        If Not HashMatches(destino) Then
            ' Deleting the bad file stops a later call from finding it and checking it again as a
            ' cached copy.
            destino.Delete()
            Throw New InvalidDataException($"El paquete descargado {destino.Name} no coincide con el hash esperado.")
        End If

        Return destino

    End Function

    ''' <summary>
    ''' Unlike Download, this always fetches into a temp directory, with no cache check, and
    ''' extracts only after the hash passes.
    ''' </summary>
    Public Sub UnzipNugetInto(dir As DirectoryInfo)

        Dim nupkg = NugetFileUrl.DownloadInTempDirectory

        If Not HashMatches(nupkg) Then
            nupkg.Delete()
            Throw New InvalidDataException($"El paquete descargado {nupkg.Name} no coincide con el hash esperado.")
        End If

        nupkg.UnzipNugetTo(dir, Nothing)

    End Sub

    ''' <summary>
    ''' A blank Hash accepts any file. Otherwise the file's SHA-1 becomes uppercase hex and is
    ''' compared without regard to case, so a lowercase stored hash still matches.
    ''' </summary>
    Private Function HashMatches(file As FileInfo) As Boolean
        If String.IsNullOrWhiteSpace(Me.Hash) Then Return True
        Using sha = SHA1.Create()
            Using stream = file.OpenRead()
                Dim digest = sha.ComputeHash(stream)
                Return Convert.ToHexString(digest).Equals(Me.Hash.Trim(), StringComparison.OrdinalIgnoreCase)
            End Using
        End Using
    End Function
End Class
