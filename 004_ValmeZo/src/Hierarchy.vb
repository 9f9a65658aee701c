' Builds a tree of HierarchyItem nodes, held as this list's top-level entries, from one of three
' sources: business-item rows linked by id and parent id, another hierarchy re-projected onto a
' new table, or table rows grouped column by column. Each constructor sets HierarchyColumns before
' filling the list, because the re-projection path reads it. The private iterators recurse one
' level per call. AllItems flattens the tree for lookups by name or by matching rows.
Imports System.Text
Imports Sydadex.Sql

Public Class Hierarchy
    Inherits List(Of HierarchyItem)

    Public Property IsBalancedHierarchy As Boolean
    Public Property HierarchyColumns As IEnumerable(Of String)

    Public Sub New(bi As ICommonBusinessItem)
        Me.HierarchyColumns = New String() {bi.IdColumnAlias()}
        ' Roots are the rows whose parent id is DBNull.
        Me.AddRange(CreateParentChildHierarchy(bi, bi.GetLovDataTable().DataRows(), DBNull.Value))
    End Sub

    Public Sub New(ref As Hierarchy, table As DataTable)
        Me.HierarchyColumns = ref.HierarchyColumns
        ' The reference hierarchy is passed as its item list, which Hierarchy inherits.
        AddRange(CreateParentChildHierarchy(ref, table))
    End Sub

    Public Sub New(dt As DataTable, columns As IEnumerable(Of QueryColumn))
        Me.HierarchyColumns = columns.Select(Function(c) c.AliasInterno).ToList()
        IsBalancedHierarchy = True
        AddRange(CreateBalancedHierarchy(dt.DataRows(), columns))
    End Sub

    Public ReadOnly Property ToText As String
        Get
            Dim sb = New StringBuilder()
            For Each i In Me
                sb.Append(i.ToText)
            Next
            Return sb.ToString()
        End Get
    End Property

    Public ReadOnly Property AllItems As IEnumerable(Of HierarchyItem)
        Get
            Return Me.SelectMany(Function(i) i.AllItems)
        End Get
    End Property

    Public Function GetItemByName(name As String) As HierarchyItem
        ' Compares the string form of each name and returns Nothing when no item matches.
        Return Me.AllItems.Where(Function(i) i.Name?.ToString() = name).FirstOrDefault()
    End Function

    Public Overridable Function GetAffectedItemsBy(rows As IEnumerable(Of DataRow)) As IEnumerable(Of HierarchyItem)
        Return AllItems.Where(Function(i) rows.Any(Function(r) i.MatchRow(r))).Select(Function(item) item)
    End Function

    Private Iterator Function CreateParentChildHierarchy(bi As ICommonBusinessItem, rows As IEnumerable(Of DataRow), parentId As Object) As IEnumerable(Of HierarchyItem)
        ' Each level rescans the whole row set; Equals lets DBNull roots match the DBNull passed
        ' in.
        For Each r In rows.Where(Function(row) row(SpecialColumnNames.IdParent.DescriptionAttribute()).Equals(parentId))
            Dim id = r(SpecialColumnNames.Id.DescriptionAttribute())
            If id Is DBNull.Value Then Continue For
            ' The current row is removed from the rows handed down, so a row that names itself as
            ' parent is not matched again below itself.
            Dim nextChildren = rows.Except(New DataRow() {r}).ToList()
            Dim childItem = New HierarchyItem(Me) With {
                .IdValues = New Object() {id},
                .Name = r(SpecialColumnNames.Item.DescriptionAttribute()),
                .Tooltip = CStr(id),
                .Items = CreateParentChildHierarchy(bi, nextChildren, id).ToList()
            }
            Yield childItem
        Next
    End Function

    Private Iterator Function CreateParentChildHierarchy(items As List(Of HierarchyItem), dt As DataTable) As IEnumerable(Of HierarchyItem)
        If items Is Nothing Then Return
        ' Single throws unless exactly one hierarchy column exists, so only single-id hierarchies
        ' can be projected.
        Dim idAlias = HierarchyColumns.Single()
        For Each item As HierarchyItem In items
            Dim id = item.IdValues.Single()
            Dim node = New HierarchyItem(Me) With {
                .Name = item.Name,
                .Tooltip = item.Tooltip,
                .Items = CreateParentChildHierarchy(item.Items, dt).ToList(),
                .Rows = dt.DataRows().Where(Function(r) r.MatchColumn(idAlias, id)).ToList(),
                .IdValues = New Object() {id}
            }
            ' A node is yielded only when its AllRows has entries, so branches with no matching
            ' rows in the new table are dropped.
            If Not node.AllRows.IsNullOrEmpty() Then Yield node
        Next
    End Function

    Private Iterator Function CreateBalancedHierarchy(rows As IEnumerable(Of DataRow), levels As IEnumerable(Of QueryColumn)) As IEnumerable(Of HierarchyItem)
        If levels.Count() = 0 Then Return
        Dim column = levels.First()
        Dim colAlias = column.AliasInterno
        Dim distinct As IEnumerable(Of Object) = rows.DistinctValues(colAlias).Ordered()

        ' With a business-item LOV order, groups follow their position in the list of values;
        ' values missing from it get IndexOf -1 and sort first.
        If column.BusinessItem()?.LovOrderBy IsNot Nothing AndAlso column.ListOfValues() IsNot Nothing Then
            Dim lov As List(Of Object) = column.ListOfValues()
            distinct = distinct.OrderBy(Function(v) lov.IndexOf(v))
        End If

        For Each distinctValue In distinct
            Dim matches = rows.Where(Function(r) r(colAlias).Equals(distinctValue)).ToList()
            Dim node = New HierarchyItem(Me) With {
                .Name = distinctValue,
                .Items = CreateBalancedHierarchy(matches, levels.Skip(1)).ToList().NullIfEmpty()
            }
            ' NullIfEmpty turns an empty child list into Nothing, so only last-level nodes carry
            ' the matching rows.
            If node.Items Is Nothing Then node.Rows = matches
            ' A DBNull group with children is flattened. For example, with levels Region then
            ' City, rows with no region yield their city nodes directly at the region level.
            If distinctValue Is DBNull.Value And Not node.Items.IsNullOrEmpty() Then
                For Each item As HierarchyItem In node.Items
                    Yield item
                Next
            Else
                Yield node
            End If
        Next
    End Function
End Class
