' Holds the state shared by every statement builder: a target table identifier fixed at
' construction, a list of BuilderColumn values and a list of BuilderPredicate conditions. The
' subclasses render these in their SydadexSql override. Constructors accept an identifier, an
' SqlTable, a full name string, or any object whose type description names the table and whose
' properties become columns with their current values. The public AddColumn and AddWhere overloads
' all funnel into two private methods that append to Values and Predicates, so both lists keep the
' order of the calls.
Imports Sydadex.Sql
Imports System.Reflection
Imports Sydadex

''' <summary>
''' Base for the statement builders. The table is fixed at construction, while columns and
''' predicates build up until SydadexSql renders them.
''' </summary>
Public MustInherit Class SqlBuilder

#Region "Propiedades"

  Public MustOverride ReadOnly Property SydadexSql As String

  Public Property Connection As IDataSource

  Protected ReadOnly Property Table As IIdentifier

  Public Property Predicates As New List(Of BuilderPredicate)

  Public Property Values As New List(Of BuilderColumn)

#End Region


  Public Sub New(ByVal table As SqlTable)
    Me.New(table.Identifier)
  End Sub

  Public Sub New(ByVal table As IIdentifier)
    _Table = table
  End Sub

  Public Sub New(ByVal fullTableName As String)
    Me.New(fullTableName.ToIdentifier)
  End Sub

  Public Sub New(ByVal tableObject As Object)

    Me.New(tableObject.GetType.GetDescription.ToIdentifier)

    For Each pinfo As PropertyInfo In tableObject.GetType.GetAllProperties
      ' IsKey is set from PrimaryKeyAttribute, so key properties are flagged in the same pass as
      ' ordinary ones rather than added separately.
      Me.AddColumn(pinfo.Name, pinfo.GetValue(tableObject)).IsKey = pinfo.HasAttribute(Of PrimaryKeyAttribute)
    Next

  End Sub


#Region "Columns"

  Private Sub AddColumn(ByVal column As BuilderColumn)
    Values.Add(column)
  End Sub

  Public Sub AddColumn(ByVal columnName As String)
    Me.AddColumn(columnName, Nothing)
  End Sub

  Public Function AddColumn(ByVal columnName As String, ByVal value As Object) As BuilderColumn
    ' Returns Nothing without adding a column when the name is null, so callers must check the
    ' result before using it.
    If columnName Is Nothing Then Return Nothing
    Dim col As New BuilderColumn With {.Name = columnName, .Value = value}
    Me.AddColumn(col)
    Return col
  End Function

  Public Function AddKeyColumn(ByVal columnName As String, ByVal value As Object) As BuilderColumn
    Dim col = Me.AddColumn(columnName, value)
    col.IsKey = True
    Return col
  End Function


  Public Sub AddKeyColumn(Of T)(ByVal sqlColumn As SqlColumn(Of T), ByVal value As T)
    AddColumn(sqlColumn, value, True)
  End Sub

  Public Sub AddColumn(Of T)(ByVal sqlColumn As SqlColumn(Of T))
    AddColumn(sqlColumn, Nothing)
  End Sub

  Public Sub AddColumn(Of T)(ByVal sqlColumn As SqlColumn(Of T), ByVal value As T)
    AddColumn(sqlColumn, value, False)
  End Sub

  Private Sub AddColumn(Of T)(ByVal sqlColumn As SqlColumn(Of T), ByVal value As T, ByVal isKey As Boolean)
    Dim bc As New BuilderColumn With {.Name = sqlColumn.ColumnName, .Value = value, .IsKey = isKey}
    AddColumn(bc)
  End Sub


#End Region


#Region "WHERE"

  Public Sub AddWhere(Of T)(ByVal sqlColumn As SqlColumn(Of T), ByVal values As IEnumerable(Of T))
    Dim strs As IEnumerable(Of String) = values.Select(Function(v) v.SydadexSerialize).ToList

    ' An empty value list becomes the always-false predicate 1=0 instead of an IN with nothing
    ' inside it. For example, the values 3 and 5 produce an IN list holding their two serialized
    ' forms after the column name.
    Dim expression As String = If(strs.Any, $"{sqlColumn.ColumnName.EncorchetaSiToca} IN ({strs.JoinComma})", "1=0").NoTranslate
    Me.AddWhere(New BuilderPredicate(expression))
  End Sub

  Public Sub AddWhere(Of T)(ByVal sqlColumn As SqlColumn(Of T), ByVal value As T)

    Dim whereExpression As String = sqlColumn.ColumnName.EncorchetaSiToca

    ' A null value is rendered as IS NULL, because an equality comparison with NULL never matches
    ' in SQL.
    If value Is Nothing Then
      whereExpression &= " IS NULL"
    Else
      whereExpression &= $"={value.SydadexSerialize}"
    End If

    Me.AddWhere(New BuilderPredicate(whereExpression))

  End Sub

  Public Sub AddWhereIsNull(Of T)(ByVal sqlColumn As SqlColumn(Of T))
    Dim whereExpression As String = $"{sqlColumn.ColumnName.EncorchetaSiToca} IS NULL".NoTranslate
    Me.AddWhere(New BuilderPredicate(whereExpression))
  End Sub

  Public Sub AddWhereIsNotNull(Of T)(ByVal sqlColumn As SqlColumn(Of T))
    Dim whereExpression As String = $"{sqlColumn.ColumnName.EncorchetaSiToca} IS NOT NULL".NoTranslate
    Me.AddWhere(New BuilderPredicate(whereExpression))
  End Sub

  Public Sub AddWhere(ByVal expr As IExpression)
    Me.AddWhere(New BuilderPredicate(expr))
  End Sub

  Private Sub AddWhere(ByVal predicate As BuilderPredicate)
    Predicates.Add(predicate)
  End Sub

  Public Sub AddWhere(ByVal expr As String)
    Me.AddWhere(New BuilderPredicate(expr))
  End Sub

#End Region

  Public Sub ExecuteNonQuery(Optional ByVal ds As IDataSource = Nothing)
    ' Uses the passed data source when one is given, otherwise falls back to the builder's own
    ' Connection.
    ds.IfIsNull(Me.Connection).ExecuteNonQuery(Me.SydadexSql)
  End Sub

End Class
