Namespace Global.Sydadex.Sql
    ''' <summary>The role of a name in a statement.</summary>
    Public Enum IdentifierType
        ''' <summary>A table or view of a database.</summary>
        Table
        ''' <summary>The alias a statement gives a table (UPDATE c ... FROM dbo.Clientes c).</summary>
        [Alias]
        ''' <summary>A table that lives only in the statement or the session: a WITH name, a #temporary table.</summary>
        AdHocTable
    End Enum
End Namespace
