Imports Sydadex.Sql
Imports ValmeZo.Language

<SerializationPriority(SerializationPriorities.Medium)>
Public Class CubeBusinessItem
    Inherits CommonBusinessItem


    ''' <summary>
    ''' Builds the item, then recurses into subitems so this tree mirrors the cube item tree.
    ''' </summary>
    Sub New(catalog As CubeCatalog, cubeItem As CubeItem)
        Me.Catalog = catalog
        Me.Name = cubeItem.Name
        If cubeItem.Expression IsNot Nothing Then
            ' The column is matched by alias to the item name. Throws if the full-join query
            ' has no such column.
            Dim col = catalog.FullJoinQuery.Columns.FirstOrDefault(Function(c) c.Alias.EsIgualA(cubeItem.Name))
            If col Is Nothing Then
                Throw New SydadexException(Literals.CubeWithUnknownColumnsExceptionMessage)
            End If
            Dim expressionFullName As String
            ' With one table, the item is qualified by that table's alias. Otherwise measures
            ' keep the column's whole expression, and other items use the alias of the first
            ' table their expression uses.
            If catalog.Tables.Count = 1 Then
                expressionFullName = $"{catalog.Tables.Single.TableAlias}.{cubeItem.Name.EncorchetaSiToca}"
            ElseIf cubeItem.IsMeasure Then
                expressionFullName = $"{col.Expression.ToString()}"
            Else
                expressionFullName = $"{col.Expression.TablesUsed.First.TableAlias}.{cubeItem.Name.EncorchetaSiToca}"
            End If
            If cubeItem.IsMeasure Then
                ' Measures are always aggregated. For example, an item over a single table
                ' becomes sum(alias.name).
                expressionFullName = $"sum({expressionFullName})"
            End If
            Me.Definition = expressionFullName.ToExpression(Nothing)
        End If
        If cubeItem.Expression.IsBusinessItem Then
            Me.Format = cubeItem.Expression.BusinessItem.Cast(Of ICommonBusinessItem).Format
        End If
        If cubeItem.Subitems IsNot Nothing Then
            Me.Items = cubeItem.Subitems.Select(Function(item) New CubeBusinessItem(catalog, CType(item, CubeItem))).ToList()
        End If
    End Sub

End Class
