Namespace Global.Sydadex.Sql
    ''' <summary>A REFERENCES / FOREIGN KEY written for a column.</summary>
    Public Interface IForeignConstraint
        ReadOnly Property Name As String
        ReadOnly Property ReferencedTable As IIdentifier
        ReadOnly Property ReferencedColumns As IList(Of String)
        ReadOnly Property OnDeleteOption As OnDeleteOptions
        ''' <summary>The written name, or FK_table_column.</summary>
        Function GetForeignKeyName(table As IIdentifier, columnName As String) As String
        Function SydadexSQL() As String
        Function CronoSQL() As String
    End Interface
End Namespace
