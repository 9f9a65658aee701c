' Copies the result of one query from a source data source into a SQL Server table with
' SqlBulkCopy. It can first drop, truncate or clear the target, and it can create the target from
' the query's column schema.
Imports System.Data.Common
Imports System.Data.SqlClient
Imports Sydadex.Sql

<SDL("BULK QUERY")>
Public Class BulkInsertTableAction
	Inherits EngineAction

	Public Property Connection As IDataSource
	Public Property Source As IDataSource
	Public Property Data As ISydadexConsulta
	Public Property TruncateOnStart As Boolean
	Public Property DeleteOnStart As Boolean
	Public Property DropIfExists As Boolean
	Public Property CreateIfNotExists As Boolean
	Public Property TargetTable As IIdentifier

	Public Overrides Sub Invoke(engine As EngineContext)
		Dim recipient = Connection.ActualDatasource()
		Dim sender = Source.ActualDatasource
		' Only one preparation step runs, in order of precedence: drop, then truncate, then
		' delete.
		If DropIfExists Then
			ExecuteNonQuery(recipient, $"DROP TABLE IF EXISTS {TargetTable.FullName}", engine)
		ElseIf TruncateOnStart Then
			ExecuteNonQuery(recipient, $"TRUNCATE TABLE {TargetTable.FullName}", engine)
		ElseIf DeleteOnStart Then
			ExecuteNonQuery(recipient, $"DELETE FROM {TargetTable.FullName}", engine)
		End If
		' Single requires the transpiled query to yield exactly one statement and throws
		' otherwise.
		Dim consultaString = Data.Transpile(Nothing).Single()
		Using dbConnection = sender.CreateDbConnection()
			Using command = dbConnection.CreateDbCommand(consultaString)
				' A schema-only pass reads the column metadata without any rows, so the CREATE
				' TABLE text can be built before the copy.
				Using lector = command.ExecuteReader(CommandBehavior.SchemaOnly)
					Dim createSt = CreateTableBuilder.GetCreateTableWithCollation(lector, TargetTable)
					If (CreateIfNotExists) Then
						ExecuteNonQuery(recipient, createSt, engine)
					End If
				End Using
			End Using


			Using command = dbConnection.CreateDbCommand(consultaString)
				Using lector = command.ExecuteReader()
					Using bulk = New SqlBulkCopy(recipient.ActualConnectionString, SqlBulkCopyOptions.Default)
					' A timeout of zero disables the bulk copy time limit, so long loads are not
					' cut off.
					bulk.BulkCopyTimeout = 0
					For Each c In Data.Columns
						' Columns are mapped by alias on both sides, so each alias must name a
						' column of the query and of the target table.
						bulk.ColumnMappings.Add(c.Alias, c.Alias)
					Next
					bulk.DestinationTableName = TargetTable.FullName
					bulk.WriteToServer(lector)
					End Using
				End Using
			End Using
		End Using
		Logger.WriteLine(String.Format(Language.Literals.PerformedBulkInsertOnParameter, TargetTable.FullName))
	End Sub
End Class
