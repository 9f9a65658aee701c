' Models one node of a tree built over query rows: each node has a Name, its own Rows, child Items
' and a back-link to its Parent. IdValues are taken from the first assigned row over the owning
' Hierarchy's HierarchyColumns, and a row is matched against a node by those values. AllItems
' walks the subtree, and AllRows, SelectsRow and EvaluateTotal all work from that walk.
Imports Sydadex.Sql

Public Class HierarchyItem

    Public Sub New(h As Hierarchy)
        Hierachy = h
    End Sub

    Public Property Hierachy As Hierarchy
    Public Property Parent As HierarchyItem

    Public Property Name As Object
    Public Property Tooltip As String

    Public Property Items As List(Of HierarchyItem)
        Get
            Return _Items
        End Get
        Set(value As List(Of HierarchyItem))
            _Items = value
            ' Assigning a list sets Parent on each child it holds at that moment; items added to
            ' the list later keep whatever Parent they had.
            value.EmptyIfNull.ForEach(Sub(item) item.Parent = Me)
        End Set
    End Property
    Private _Items As List(Of HierarchyItem)

    Public Property IdValues As IEnumerable(Of Object)
    Public Property Rows As IEnumerable(Of DataRow)
        Set(value As IEnumerable(Of DataRow))
            _Rows = value
            Dim r = value?.FirstOrDefault
            ' IdValues comes from the first row only and becomes Nothing when value is Nothing or
            ' empty, so set Rows after the Hierarchy and its HierarchyColumns are ready.
            IdValues = r?.GetValues(Hierachy.HierarchyColumns)
        End Set
        Get
            Return _Rows
        End Get
    End Property
    Private _Rows As IEnumerable(Of DataRow)

    Public ReadOnly Property AllRows As IEnumerable(Of DataRow)
        Get
            Return AllItems.SelectMany(Function(i) i.Rows.EmptyIfNull)
        End Get
    End Property

    Public Overridable ReadOnly Property ToText As String
        Get
            Dim sb As New System.Text.StringBuilder()

            If Name Is DBNull.Value Then
                sb.AppendLine("NULL")
            Else
                sb.AppendLine(Name.ToString())
            End If
            For Each i In Items.EmptyIfNull
                ' Each child's text, which already holds its own subtree, passes through Tabulado
                ' before being appended, so deeper levels nest inside their parent.
                sb.AppendLine(i.ToText.Tabulado)
            Next
            Return sb.ToString
        End Get
    End Property

    Public Function SelectsRow(row As DataRow) As Boolean
        ' Tests this node and every descendant.
        Return AllItems.ToList.Any(Function(item) item.MatchRow(row))
    End Function

    Public Function MatchRow(row As DataRow) As Boolean
        ' A node without IdValues never matches.
        If IdValues.IsNullOrEmpty Then Return False
        Return row.MatchColumns(Hierachy.HierarchyColumns, IdValues)
    End Function

    Public Function EvaluateTotal(col As QueryColumn)
        If col.IsMeasure Then
            Return col.EvaluateTotal(AllRows)
        Else
            ' Non-measure columns give the distinct values of AliasInterno over this node's own
            ' Rows, or over the whole subtree when Rows is Nothing, reduced by SingleIfOnlyOne.
            Return ExtensionesDeObject_Common.IfIsNull(Rows, AllRows).EmptyIfNull.DistinctValues(col.AliasInterno).SingleIfOnlyOne
        End If
    End Function

    ''' <summary>
    ''' Pre-order depth-first: yields the node itself, then each child's subtree in list order.
    ''' </summary>
    Public ReadOnly Iterator Property AllItems As IEnumerable(Of HierarchyItem)
        Get
            Yield Me
            For Each item In Items.EmptyIfNull
                For Each recursiveItem In item.AllItems
                    Yield recursiveItem
                Next
            Next
        End Get
    End Property


End Class
