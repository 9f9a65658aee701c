' Renders an INSERT statement whose values come from the inherited Values list of BuilderColumn,
' each written as serialized value then column name under a SELECT line, and ending with a
' semicolon. ExecuteAndRetriveIdentity sends that text to a data source and returns the Long it
' reports.
Imports Sydadex.Sql

Public Class InsertBuilder : Inherits SqlBuilder
    Public Sub New(table As IIdentifier)
        MyBase.New(table)
    End Sub
    Public Sub New(sqlTable As SqlTable)
        MyBase.New(sqlTable)
    End Sub
    Public Sub New(tableObject As Object)
        MyBase.New(tableObject)
    End Sub
    Public Sub New(fullTableName As String)
        MyClass.New(fullTableName.ToIdentifier)
    End Sub

    Public Const Command As String = "INSERT"

    Public Overrides ReadOnly Property SydadexSql As String

        Get

            ' Clearing IsKey on every value before rendering means no column name gets the "#" key
            ' marker in an insert; the flags stay cleared on the BuilderColumn objects afterwards.
            Me.Values.ForEach(Sub(c) c.IsKey = False)


            ' Without values or a table no statement is produced.
            If Me.Values.IsNullOrEmpty Or Me.Table Is Nothing Then
                Return Nothing
            End If

            Dim str As New System.Text.StringBuilder
            str.AppendLine(Command & " " & Me.Table.FullName)
            str.AppendLine("SELECT")

            Dim allValues As IEnumerable(Of BuilderColumn) = Me.Values
            Dim projected = allValues.Select(Function(c) New With {.c = c, .sql = c.SydadexSql})

            Dim cols As IEnumerable(Of String) = projected.Select(Function(a) a.sql)

            str.Append(cols.JoinCommaLines.Tabulado)

            str.AppendLine(";")
            Return str.ToString
        End Get

    End Property

    Public Function ExecuteAndRetriveIdentity(Optional ds As IDataSource = Nothing) As Long
        Return ds.ExecuteNonQueryAndRetriveIdentity(SydadexSql)
    End Function

End Class
