' Removes duplicates from a set of files, keeping the first copy of each in input order.
Imports ValmeZo
Imports ValmeZo.Language

Module ExtensionesDeCronoFiles

    Private Function Distintos(ficheros As IEnumerable(Of SydadexFile)) As List(Of SydadexFile)
        Dim res As New List(Of SydadexFile)
        For Each pdte In ficheros
            If Not res.Exists(Function(f) f.FileInfo.IsSameFile(pdte.FileInfo)) Then res.Add(pdte)
        Next
        Return res
    End Function
End Module
