' Edits the sort order of a query's columns. The constructor builds OrderColumns from the columns
' with a positive OrderByPosition, sorted by that position, and AvailableColumns from every
' column. GuardarCambios writes the list back as 1-based positions and resets every column not in
' the list.
Imports ValmeZo
Imports System.ComponentModel
Imports ValmeZo.Language
Imports Sydadex.Sql

Namespace Reports
Public Class PanelOrderBy
    Inherits Paneles.PanelBase
    Private _Query As Query
    Public ReadOnly Property Query As Query
        Get
            Return _Query
        End Get
    End Property
    Private _OrderColumns As IEnumerable(Of IColumnOrder)
    Public Property OrderColumns() As IEnumerable(Of IColumnOrder)
        Get
            Return _OrderColumns
        End Get
        Set(value As IEnumerable(Of IColumnOrder))
            _OrderColumns = value
        End Set
    End Property
    Private _AvailableColumns As IEnumerable(Of NameWithIcon)
    Public Property AvailableColumns() As IEnumerable(Of NameWithIcon)
        Get
            Return _AvailableColumns
        End Get
        Set(value As IEnumerable(Of NameWithIcon))
            _AvailableColumns = value
        End Set
    End Property

    Public Sub New(c As Query)
        MyBase.New(ValmeZo.Language.Literals.ConfigureOrderBy)
        _Query = c
        InitializeComponent()
        ' OrderByPosition 0 means unsorted. Columns A=2, B=0, C=1 give the list [C, A] with each
        ' column's direction.
        OrderColumns = c.Columns.Where(Function(col) col.OrderByPosition > 0).
            OrderBy(Function(col) col.OrderByPosition).
            Select(Function(col) New ColumnOrder With {.ColumnName = col.AliasInterno, .OrderMode = If(col.IsDescending, OrderMode.Desc, OrderMode.Asc)}).
            ToList
        AvailableColumns = c.Columns.Select(Function(col) New NameWithIcon With {.Name = col.AliasInterno, .Icon = col.SydadexExpression.Icon}).ToList
        DataContext = New Clon(Me)
        StartSize = New System.Windows.Size(450, 350)
        AcceptIconVisible = False
    End Sub

    Public Overrides Function GuardarCambios() As Boolean
        For Each columna In Query.Columns
            ' Names are matched with EsEquivalente; if a column appears twice in the list, only
            ' its first entry counts.
            Dim columnaOrden = OrderColumns.FirstOrDefault(Function(columnOrden) columnOrden.ColumnName.EsEquivalente(columna.AliasInterno))
            If columnaOrden Is Nothing Then
                ' Columns left out of the list become unsorted and ascending.
                columna.OrderByPosition = 0
                columna.IsDescending = False
            Else
                ' Position follows list order. For the list [C, A], C gets 1 and A gets 2,
                ' whatever their old positions were.
                columna.OrderByPosition = OrderColumns.IndexOf(columnaOrden) + 1
                columna.IsDescending = columnaOrden.OrderMode = OrderMode.Desc
            End If
        Next
        Return True
    End Function
End Class
End Namespace
