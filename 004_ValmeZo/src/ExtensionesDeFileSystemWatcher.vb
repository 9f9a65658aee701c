' Points a FileSystemWatcher at one file so that only last-write changes to it raise events, and
' switches event raising on or off; Activate skips any watcher that has no path yet.
Imports Crono.Sql
Imports System.IO
Imports System.Runtime.CompilerServices

Public Module ExtensionesDeFileSystemWatcher
    <Extension>
    Public Sub ConfigureForFile(watcher As FileSystemWatcher, fi As FileInfo)
        ' Raising is switched off first, so a null or missing file leaves the watcher silent
        ' rather than still watching its previous target.
        watcher.Desactivate
        If fi.IsNotNullAndExists Then
            watcher.Path = fi.DirectoryName
            watcher.Filter = fi.Name
            watcher.NotifyFilter = NotifyFilters.LastWrite
            watcher.EnableRaisingEvents = True
        End If
    End Sub

    <Extension>
    Public Sub Desactivate(watcher As FileSystemWatcher)
        watcher.EnableRaisingEvents = False
    End Sub

    <Extension>
    Public Sub Activate(watcher As FileSystemWatcher)
        If watcher.Path.IsNullOrEmpty Then Return
        watcher.EnableRaisingEvents = True
    End Sub

End Module
