Imports System.Runtime.CompilerServices
Imports Sydadex.Sql

''' <summary>
''' Kind of a business item (folder, filter, indicator or dimension) and the forms of its name
''' in Sydadex SQL.
''' </summary>
Partial Public Module ExtensionesDeBusinessItem

    ''' <summary>
    ''' A folder only groups other items: it has no definition.
    ''' </summary>
    <Extension>
    Public Function EsCarpeta(bi As IBusinessItem) As Boolean
        Return bi.Definition Is Nothing
    End Function

    ''' <summary>
    ''' A filter is an item whose definition is a condition.
    ''' </summary>
    <Extension>
    Public Function EsFiltro(bi As IBusinessItem) As Boolean
        Return Not bi.EsCarpeta AndAlso bi.Definition.IsPredicate
    End Function

    ''' <summary>
    ''' An indicator (measure) is an item whose definition aggregates.
    ''' </summary>
    <Extension>
    Public Function EsIndicador(bi As IBusinessItem) As Boolean
        Return Not bi.EsCarpeta AndAlso Not bi.EsFiltro AndAlso bi.Definition.IsMeasure(Nothing)
    End Function

    ''' <summary>
    ''' A dimension is any item with a definition that is neither a filter nor an indicator.
    ''' </summary>
    <Extension>
    Public Function EsDimension(bi As IBusinessItem) As Boolean
        Return Not bi.EsCarpeta AndAlso Not bi.EsFiltro AndAlso Not bi.EsIndicador
    End Function

    ''' <summary>
    ''' True when another item of the catalog (not a folder) has the same name, so the name alone
    ''' does not tell which one is meant.
    ''' </summary>
    <Extension>
    Public Function IsDuplicate(bi As ICommonBusinessItem) As Boolean
        If bi?.Catalog Is Nothing Then Return False
        Return bi.Catalog.AllBusinessItems.Any(Function(other) other IsNot bi AndAlso Not other.EsCarpeta AndAlso
                                                                String.Equals(other.Name, bi.Name, StringComparison.OrdinalIgnoreCase))
    End Function

    ''' <summary>
    ''' The reference to the item in Sydadex SQL that also names its guid: [Name]|[guid].
    ''' </summary>
    <Extension>
    Public Function NameWithGuid(bi As IBusinessItem) As String
        Dim name = $"[{bi.Name?.Replace("]", "]]")}]"
        If String.IsNullOrEmpty(bi.Guid) Then Return name
        Return $"{name}|[{bi.Guid.Replace("]", "]]")}]"
    End Function

    ''' <summary>
    ''' Variables (@name) the definition of the item uses, directly or through other items.
    ''' </summary>
    <Extension>
    Public Function SqlVariables(bi As ICommonBusinessItem) As IEnumerable(Of String)
        If bi?.Definition Is Nothing Then Return Enumerable.Empty(Of String)
        Return CType(bi.Catalog, ICommonCatalog).SqlVariablesEn(bi.Definition.SydadexSql)
    End Function

    ''' <summary>
    ''' True when the item or any item below it is one of the given items.
    ''' </summary>
    <Extension>
    Public Function IncludesAnyItemOf(bi As ICommonBusinessItem, items As IEnumerable(Of ICommonBusinessItem)) As Boolean
        Return CBool(bi.IncluyeAlgunObjetoDe(items))
    End Function

    ''' <summary>
    ''' Tables of the catalog the definition of the item reads.
    ''' </summary>
    <Extension>
    Public Function TablesUsed(bi As IBusinessItem) As IEnumerable(Of ITable)
        If bi?.Definition Is Nothing Then Return Enumerable.Empty(Of ITable)
        Return bi.Definition.TablesUsed
    End Function

End Module
