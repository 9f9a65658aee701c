' Extension methods over a tree of AccessiblePath nodes: FindPath walks a slash-separated path
' down through Items, ContainsPath answers membership through it, and AllFiles and AllDirectories
' split the flattened sequence from AllItems by IsFile.
Imports System.Runtime.CompilerServices
Imports Sydadex.Sql

Public Module ExtensionesDeAccessiblePath


    <Extension> Public Function ContainsPath(accessiblePaths As IEnumerable(Of AccessiblePath), path As String) As Boolean
        If path.IsNullOrEmpty Then
            ' A null or empty path counts as found whenever the collection itself exists.
            Return accessiblePaths IsNot Nothing
        Else
            Return accessiblePaths.FindPath(path) IsNot Nothing
        End If
    End Function

    <Extension> Public Function FindPath(accessiblePaths As IEnumerable(Of AccessiblePath), path As String) As AccessiblePath

        Dim parts = path.TrimStartingSlash.TrimFinalSlash.Split("/")
        ' A wrapper node holding the top level lets the loop descend from the root like from any
        ' other node; e.g. "/a/b/" gives segments "a" and "b".
        Dim actual As New AccessiblePath With {.Items = accessiblePaths}
        For Each part In parts
            actual = actual.Items.EmptyIfNull.FirstOrDefault(Function(p) p.Path = part)
            ' The first unmatched segment ends the search with Nothing.
            If actual Is Nothing Then Exit For
        Next

        Return actual
    End Function

    <Extension> Public Function AllFiles(accessiblePaths As IEnumerable(Of AccessiblePath)) As IEnumerable(Of AccessiblePath)
        Return accessiblePaths.AllItems.Where(Function(path) path.IsFile)
    End Function

    <Extension> Public Function AllDirectories(accessiblePaths As IEnumerable(Of AccessiblePath)) As IEnumerable(Of AccessiblePath)
        Return accessiblePaths.AllItems.Where(Function(path) Not path.IsFile)
    End Function

    <Extension> Public Function AllItems(accessiblePaths As IEnumerable(Of AccessiblePath)) As IEnumerable(Of AccessiblePath)
        Return accessiblePaths.SelectMany(Function(p) p.AllItems)
    End Function

    <Extension> Public Function AsList(accessiblePath As AccessiblePath) As IEnumerable(Of AccessiblePath)
        ' A node without children yields an empty sequence, not a one-item list.
        Return If(accessiblePath IsNot Nothing AndAlso accessiblePath.Items.EmptyIfNull.Count > 0, {accessiblePath}, {})
    End Function

#Region " Instructions "

    <Extension> Public Function SubInstrucciones(i As Sql.IStatement) As IEnumerable(Of Sql.IStatement)
        Return i.Items
    End Function

#End Region


End Module
