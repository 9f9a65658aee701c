' Builds a business item for one cube column. It links the item to its catalog, copies the name,
' turns a column of the catalog's full join query into an expression, and wraps measures in sum.
' It then takes the format from an underlying business item and builds subitems recursively with
' the same catalog.
Imports ValmeZo.Language
Imports Sydadex.Sql

''' <summary>
''' Represent each column of one cube 
''' </summary>
<SerializationPriority(SerializationPriorities.Level4)>
Partial Public Class CubeBusinessItem
    Inherits CommonBusinessItem


    Public Sub New(parentCatalog As CubeCatalog, cubeItem As CubeItem)
        Catalog = parentCatalog
        Name = cubeItem.Name

        If cubeItem.Expression IsNot Nothing Then

            Dim _expr As String
            ' The column must have an alias matching the item name, or a SydadexException stops
            ' construction.
            Dim col = parentCatalog.FullJoinQuery.Columns.Where(Function(column) column.Alias.EsIgualA(cubeItem.Name)).FirstOrDefault
            If col Is Nothing Then Throw New SydadexException(Literals.CubeWithUnknownColumnsExceptionMessage)
            ' With one table, the expression uses that table's alias, and with several tables, a
            ' measure keeps the column's own expression text.
            If parentCatalog.Tables.Count = 1 Then
                'avoid ambiguition derived from not biasing columns with schema and alias on single table catalogs
                _expr = String.Format("{0}.{1}", parentCatalog.Tables.Single.TableAlias, cubeItem.Name.EncorchetaSiToca)
            Else
                If cubeItem.IsMeasure Then
                    _expr = String.Format("{0}", col.Expression.ToString)
                Else

                    _expr = String.Format("{0}.{1}", col.Expression.TablesUsed.First.TableAlias, cubeItem.Name.EncorchetaSiToca)
                End If
            End If
            ' For example, a measure X in a single table aliased t becomes sum(t.X), with X as
            ' returned by EncorchetaSiToca.
            If cubeItem.IsMeasure Then
                _expr = String.Format("sum({0})", _expr)
            End If
            Definition = _expr.ToExpression(Nothing)

        End If

        If cubeItem.Expression.IsBusinessItem Then
            Format = cubeItem.Expression.BusinessItem.Cast(Of ICommonBusinessItem).Format
        End If


        If cubeItem.Subitems IsNot Nothing Then
            ' Each subitem becomes a CubeBusinessItem of the same catalog, repeating these steps
            ' down the tree.
            Items = cubeItem.Subitems.Select(Function(item) New CubeBusinessItem(parentCatalog, item)).ToList
        End If
    End Sub
End Class
