' Describes one foreign key built from a group of metadata rows, one row per key column. The base
' constructor fills the key-level properties from the first row, and each row also becomes a
' column entry ordered by position. The resulting object can name its tables, produce DROP text,
' map the delete rule to an option, and decide whether it differs from a desired column
' definition.
Imports Sydadex.Sql

Public Class ForeignKeyInfo
    Inherits ItemInfo(Of SydadexViews.ForeignKeys)

    Sub New(rows As IEnumerable(Of DataRow))
        ' Key-level values come from the first row only, and an empty row sequence throws here.
        MyBase.New(rows.First)

        ' Sorting by OrdinalPosition means rows arriving with positions 2 then 1 still yield the
        ' columns in order 1, 2. ToList builds the list once, so the query is not re-run on each
        ' read.
        Columns = rows.Select(Function(row) New With {.row = row, .col = New ForeignKeyColumnMetadata(row)}) _
                      .OrderBy(Function(a) a.col.OrdinalPosition) _
                      .Select(Function(a) a.col) _
                      .ToList
    End Sub
    Property SchemaName As String
    Property ForeignKeyName As String
    Property UpdateRule As String
    Property DeleteRule As String
    Property TableSchemaName As String
    Property TableName As String
    Property IsNullable As Boolean
    Property DataType As String
    Property ReferencedPrimaryKeyName As String
    Property ReferencedSchemaName As String
    Property ReferencedTableName As String
    Property ReferencedOrdinalPosition As Integer
    Property IsDisabled As Boolean

    Property Columns As IEnumerable(Of ForeignKeyColumnMetadata)


    Function DropSql() As String

        Return ExtensionesDeIForeignKey.DropForeignKeySql(TableIdentifier, ForeignKeyName)

    End Function
    Function TableIdentifier() As IIdentifier
        Return String.Format("[{0}].[{1}]", SchemaName, TableName).ToIdentifier
    End Function
    Function ReferencedTableIdentifier() As IIdentifier
        Return String.Format("[{0}].[{1}]", ReferencedSchemaName, ReferencedTableName).ToIdentifier
    End Function
    Function OnDeleteOption() As OnDeleteOptions

        ' An empty or unrecognised rule gives Sin_Accion, while an explicit "NO ACTION" gives the
        ' separate value SinAccion.
        If DeleteRule.IsNullOrEmpty Then Return OnDeleteOptions.Sin_Accion
        If DeleteRule = "NO ACTION" Then Return OnDeleteOptions.SinAccion
        If DeleteRule = "CASCADE" Then Return OnDeleteOptions.Cascada
        If DeleteRule = "SET NULL" Then Return OnDeleteOptions.EstablecerNull
        If DeleteRule = "SET DEFAULT" Then Return OnDeleteOptions.EstablecerDefault

        Return OnDeleteOptions.Sin_Accion
    End Function

    Friend Function NeedsAlteration(table As TableInfo, goalColumn As IColumn) As Boolean

        Dim fkColumn As IForeignConstraint = goalColumn.ForeignKey

        ' A goal column with no foreign key never needs this key altered.
        If fkColumn Is Nothing Then Return False

        Dim foreignName As String = fkColumn.GetForeignKeyName(table.Identifier, goalColumn.Name)

        Dim option1 = fkColumn.OnDeleteOption
        ' Sin_Accion is folded into SinAccion first, so a goal without an explicit option matches
        ' an existing NO ACTION key.
        If option1 = OnDeleteOptions.Sin_Accion Then option1 = OnDeleteOptions.SinAccion

        ' Only the name and delete option are compared; the update rule and column list do not
        ' affect the result.
        Return foreignName <> ForeignKeyName OrElse option1 <> OnDeleteOption()

    End Function

    Function ColumnNames() As IEnumerable(Of String)
        Return Columns.Select(Function(c) c.ColumnName)
    End Function
End Class


Public Class ForeignKeyColumnMetadata
    Inherits ItemInfo(Of SydadexViews.ForeignKeys)
    Property OrdinalPosition As Integer
    Property ColumnName As String
    Property ReferencedColumnName As String

    Sub New(row As DataRow)
        MyBase.New(row)
    End Sub

End Class
