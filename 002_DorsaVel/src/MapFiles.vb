' Resolves a shapefile path or URL to local .shp and .dbf URIs. For a local path, the constructor
' checks that the .shp exists and uses it in place, with the .dbf beside it. A remote map is
' mapped to same-named files in CronoDirectories.MapsDirectory, and each file is downloaded the
' first time its property is read while it is missing. A successful .shp download also reads
' DbfLocalUri, so the .dbf is fetched with it.
Imports System.IO
Imports ValmeZo
Imports Crono.Sql

Public Class MapFiles

    Private ReadOnly _ShpLocalUri As Uri
    Private ReadOnly _DbfLocalUri As Uri

    Private ReadOnly MapUri As Uri
    Public ReadOnly Property ShpLocalUri As Uri
        Get
            ' A download happens only when the map is remote, the cached .shp is absent, and the
            ' extension equals ".shp" exactly, so ".SHP" is never fetched.
            If Not File.Exists(_ShpLocalUri.LocalPath) AndAlso Not MapUri.IsFile AndAlso MapUri.GetExtension.Equals(".shp") Then
                Dim shpFileInfo = _ShpLocalUri.LocalPath.ToFileInfo
                Try
                    Dim bytes = MapUri.DownloadBytes
                    shpFileInfo.WriteBytes(bytes)
                Catch ex As Exception
                End Try

                If shpFileInfo.ExistsNow Then
                    ' Reading the property only triggers the .dbf download; the value itself is
                    ' not used.
                    Dim tmp = DbfLocalUri
                End If
            End If
            Return _ShpLocalUri
        End Get
    End Property

    Public ReadOnly Property DbfLocalUri As Uri
        Get
            If Not File.Exists(_DbfLocalUri.LocalPath) AndAlso Not MapUri.IsFile Then
                Dim slash = MapUri.ToString.Split("/")
                Dim dbfUri = New Uri(String.Join("/", slash.Take(slash.Count - 1)) & "/" & MapUri.GetFileNameWithoutExtension & ".dbf")
                Dim dbfFileInfo = _DbfLocalUri.LocalPath.ToFileInfo
                Try
                    Dim bytes = dbfUri.DownloadBytes
                    dbfFileInfo.WriteBytes(bytes)
                Catch ex As Exception
                End Try
            End If
            Return _DbfLocalUri
        End Get
    End Property


    Public Sub New(mapPath As String)
        MapUri = New Uri(mapPath)
        If MapUri.IsFile Then
            Dim shpFileInfo = New FileInfo(MapUri.LocalPath)
            If Not shpFileInfo.Exists Then Throw New CronoException(String.Format(Language.Literals.CannotLocateMapFileParameterBetweenQuotes, shpFileInfo.FullName))
            _ShpLocalUri = MapUri
            _DbfLocalUri = New Uri(shpFileInfo.Directory.Combine($"{shpFileInfo.NameWithoutExtension}.dbf").FullName)
            Exit Sub
        End If
        ' Both cache names come from the remote file name alone, so two maps with the same file
        ' name from different URLs share cache files.
        Dim cronoTempDirectory = CronoDirectories.MapsDirectory
        _ShpLocalUri = New Uri(cronoTempDirectory.Combine($"{MapUri.GetFileNameWithoutExtension}.shp").FullName)
        _DbfLocalUri = New Uri(cronoTempDirectory.Combine($"{MapUri.GetFileNameWithoutExtension}.dbf").FullName)
    End Sub

End Class
