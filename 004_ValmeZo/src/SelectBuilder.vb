' Renders a SELECT statement from the columns and predicates collected in the SqlBuilder base, and
' runs it through the builder's Connection. The row-based constructor fills both lists from an
' ITableRow by reflection. Every property becomes a selected column, and each primary-key property
' becomes an equality predicate on its serialized value. SydadexSql assembles the text afresh on
' each read, so columns or predicates added later still appear. Each Execute method reads it once
' and hands it to ExtensionesDeDataSource.
Imports Sydadex.Sql
Imports System.Reflection
Imports System.Text

''' <summary>
''' Builds a SELECT over one table from its columns and predicates; the statement text is rebuilt
''' on every read of SydadexSql.
''' </summary>
Public Class SelectBuilder
  Inherits SqlBuilder

  Public Sub New(ByVal table As IIdentifier)
    MyBase.New(table)
  End Sub

  Public Sub New(ByVal table As SqlTable)
    MyBase.New(table)
  End Sub

  Public Sub New(ByVal row As ITableRow)
    Me.New(row.GetTableIdentifier)

    Dim lstKeys = row.PKProperties.ToList

    For Each p As PropertyInfo In row.GetType.GetAllProperties
      Me.AddColumn(p.Name)
    Next

    For Each pk As PropertyInfo In lstKeys
      Dim value = ExtensionesDeObject_Sql.SydadexSerialize(pk.GetValue(row))
      Me.AddWhere($"{pk.Name}={value}")
    Next
  End Sub

  Public Sub New(ByVal fullTableName As String)
    MyBase.New(fullTableName)
  End Sub

  Public Overrides ReadOnly Property SydadexSql As String
    Get
      If Me.Table Is Nothing Then
        Return Nothing
      End If

      Dim txt As New StringBuilder
      txt.AppendLine("SELECT")

      Dim columns = Me.Values.Select(Function(v) v.Name.EncorchetaSiToca)
      txt.AppendLine(columns.JoinCommaLines.Tabulado)

      txt.AppendLine($"FROM {Me.Table.FullName}")

      ' Predicates that render to Nothing are dropped, and identical texts are kept once, so
      ' adding the same condition twice yields a single AND term.
      Dim lstWheres = Me.Predicates.EmptyIfNull.Select(Function(p) New With {.p = p, .s = p.SydadexSql}).Select(Function(a) a.s).SkipNulls.Distinct
      If Not lstWheres.IsNullOrEmpty Then
        txt.AppendLine("WHERE")
        txt.AppendLine(lstWheres.JoinANDLines.Tabulado)
      End If

      Return txt.ToString
    End Get
  End Property


  Public Function ExecuteScalar(Of T)() As T
    Return ExtensionesDeDataSource.ExecuteScalar(Of T)(Me.Connection, Me.SydadexSql)
  End Function

  Public Function ExecuteList(Of T)() As IEnumerable(Of T)
    Return ExtensionesDeDataSource.ExecuteList(Of T)(Me.Connection, Me.SydadexSql)
  End Function

  Public Function ExecuteQuery() As DataTable
    Return ExtensionesDeDataSource.ExecuteQuery(Me.Connection, Me.SydadexSql, Nothing)
  End Function

End Class
