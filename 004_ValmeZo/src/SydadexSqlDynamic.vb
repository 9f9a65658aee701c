Imports Sydadex.Sql

''' <summary>
''' Passes each request on to the objects it receives and holds no state of its own: queries run on
''' the shared context's connection, table-creation statements come from the ETL statement's target
''' table, and column names come from a schema query read through that same connection.
''' </summary>
Public Class SydadexSqlDynamic
       Implements ISydadexSqlDynamic


       Function ExecuteQuery(query As ISydadexConsulta, engine As ISharedContext) As DataTable Implements ISydadexSqlDynamic.ExecuteQuery
           Return query.Execute(engine.Connection)
       End Function

       Function CreateOrAlterTableAsQuery(etl As IEtlStatement, engine As ISharedContext) As IEnumerable(Of String) Implements ISydadexSqlDynamic.CreateOrAlterTableAsQuery
           Return etl.TargetTable.CreateOrAlterTableAsQuery(etl, engine)
       End Function

       Function GetColumnsNames(query As ISydadexConsulta, engine As ISharedContext) As IEnumerable(Of String) Implements ISydadexSqlDynamic.GetColumnsNames
           Dim schemaQuery = query.SchemaQuery(engine)
		' A null engine or connection, or a failed schema read, returns Nothing rather than an
		' empty sequence.
		Dim cols = engine?.Connection?.TryGetSchemaColumns(schemaQuery)?.ToList
		' ToList runs the schema read once, while the name projection stays lazy.
		Return cols?.Select(Function(c) c.Name)
	End Function
End Class
