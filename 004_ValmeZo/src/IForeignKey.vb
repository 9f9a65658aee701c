''' <summary>
''' Describes a foreign key: its own column names, the referenced table and that table's column
''' names, a nullability flag, and update and delete rules held as strings.
''' </summary>
<Sql.SDL("FOREIGN KEY", Sql.SerializationModes.Economy)>
Public Interface IForeignKey
    Property Name As String
    Property IsNullable As Boolean
    Property ColumnNames As IEnumerable(Of String)
    Property ReferencedTableName As String
    Property ReferencedColumnNames As IEnumerable(Of String)
    Property UpdateRule As String
    Property DeleteRule As String
End Interface
