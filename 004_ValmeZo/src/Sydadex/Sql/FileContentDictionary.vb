Imports System.Collections.Concurrent
Imports System.IO

Namespace Global.Sydadex.Sql

    ''' <summary>
    ''' A cache of values read from files, one per file (by full name). A value is kept while its
    ''' file keeps the same size and last write time; once the file changes (or disappears and comes
    ''' back) the next GetOrAdd reads it again.
    ''' </summary>
    Public Class FileContentDictionary(Of T)

        Private Class Entry
            Public Stamp As String
            Public Value As T
        End Class

        Private ReadOnly Entries As New ConcurrentDictionary(Of String, Entry)(StringComparer.OrdinalIgnoreCase)

        Private Shared Function StampOf(file As FileInfo) As String
            file.Refresh()
            If Not file.Exists Then Return "missing"
            Return $"{file.Length} {file.LastWriteTimeUtc.Ticks}"
        End Function

        ''' <summary>
        ''' The cached value of file, or the result of read (then cached) when the file is new to
        ''' the cache or has changed since it was read.
        ''' </summary>
        Public Function GetOrAdd(file As FileInfo, read As Func(Of T)) As T
            Dim key = file.FullName
            Dim stamp = StampOf(file)
            Dim current As Entry = Nothing
            If Entries.TryGetValue(key, current) AndAlso current.Stamp = stamp Then Return current.Value
            Dim fresh As New Entry With {.Stamp = stamp, .Value = read()}
            Entries(key) = fresh
            Return fresh.Value
        End Function

    End Class

End Namespace
