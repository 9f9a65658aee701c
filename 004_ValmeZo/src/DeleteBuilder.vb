' Builds a Sydadex DELETE statement for one table, with conditions added through the inherited
' AddWhere and kept in Predicates. The row-based constructor derives those conditions from the
' row's key properties, so the statement is restricted by that row's key values.
Imports Sydadex.Sql

Public Class DeleteBuilder : Inherits SqlBuilder

#Region "Constructors"
    Sub New(table As IIdentifier)
        MyBase.New(table)
    End Sub

    Sub New(table As SqlTable)
        MyBase.New(table)
    End Sub

    Sub New(fullTableName As String)
        MyBase.New(fullTableName)
    End Sub

    ''' <summary>
    ''' Each key property adds a condition of the form name=serialized value, e.g. a key Id holding
    ''' 7 gives "Id=" followed by the serialized 7. A row type with no key properties throws
    ''' NotImplementedException.
    ''' </summary>
    Sub New(row As ITableRow)
        MyClass.New(row.GetTableIdentifier)

        Dim l As List(Of Reflection.PropertyInfo) = PkProperties(row).ToList

        If l.Count = 0 Then
            Throw New NotImplementedException
        End If

        For Each p In l
            Dim s As String = $"{p.Name}={ExtensionesDeObject_Sql.SydadexSerialize(p.GetValue(row))}"
            AddWhere(s)
        Next
    End Sub

#End Region

    Public Overrides ReadOnly Property SydadexSql As String

        Get
            If Table Is Nothing Then Return Nothing
            Dim str As New System.Text.StringBuilder
            str.AppendLine($"DELETE FROM {Table.FullName}")
            ' Predicates are de-duplicated as in QueryBuilder; with none, the statement is DELETE
            ' FROM with no WHERE clause.
            Dim preds = Me.Predicates.EmptyIfNull.Select(Function(p) New With {Key .p = p, .s = p.SydadexSql}).Select(Function(a) a.s).SkipNulls.Distinct()
            If Not preds.IsNullOrEmpty Then
                str.AppendLine("WHERE")
                str.AppendLine(preds.JoinANDLines.Tabulado)
            End If

            Return str.ToString
        End Get

    End Property

End Class
