' Lists the table names that a procedure's ETL loads touch, either each load's main table or the
' sorted tables the loads reference.
Imports Sydadex.Sql

Public Module ExtensionesDeStatement

    <System.Runtime.CompilerServices.Extension>
    Public Function MainTables(proc As ICreateProcedure) As IEnumerable(Of String)
        ' Gives one entry per load without Distinct, so a main table shared by several loads
        ' appears more than once.
        Return proc.Loads.Select(Function(etl) etl.MainIdentifier.FullName)
    End Function

    <System.Runtime.CompilerServices.Extension>
    Public Function ReferencedTables(proc As ICreateProcedure) As IEnumerable(Of String)
        Return proc.Loads.SelectMany(Function(etl) etl.ReferencedTables).Distinct.Ordered
    End Function

    <System.Runtime.CompilerServices.Extension>
    Public Function ReferencedTables(load As IEtlStatement) As IEnumerable(Of String)
        If load Is Nothing Then Return {}
        Dim targetTableName = load.TargetTable?.FullName
        Dim identifiers = load?.Identifiers()
        ' Identifier names are de-duplicated, and the load's own target table name is given to
        ' ExceptOne before ordering.
        Return identifiers.EmptyIfNull.Select(Function(i) i.FullName).Distinct.ExceptOne(targetTableName).Ordered
    End Function

End Module
