Imports ValmeZo
Imports Sydadex.Sql

''' <summary>ETL statements of scripts as a user writes them: a load whose source has common table expressions, read as
''' SQL Server's T-SQL, and an INSERT ... SELECT with aliases run on the PostgreSQL test database as the SQL editor's Run sends it.</summary>
<Collection("ODBC database")>
Public Class EtlScriptProbeTests
    Inherits OdbcDatabaseTests

    <Fact>
    Public Sub ALoadFromAQueryWithCommonTableExpressionsWritesThemBeforeEachStatement()
        Dim cte = "WITH c AS (SELECT 1 AS Id, 'x' AS Name) "
        Assert.Equal({cte & "DELETE t FROM [dwh].[T] AS t WHERE EXISTS (SELECT 1 FROM (SELECT Id, Name FROM c) AS s WHERE t.[Id] = s.[Id])",
                      cte & "INSERT INTO [dwh].[T] ([Id], [Name]) SELECT s.[Id], s.[Name] FROM (SELECT Id, Name FROM c) AS s"},
                     ("LOAD REPLACE INTO dwh.T KEY (Id) " & cte & "SELECT Id, Name FROM c").Transpile())
    End Sub

    <Fact>
    Public Sub AnInsertOfASelectWithAliasesInsertsItsValues()
        Scalar("DROP SCHEMA IF EXISTS probe_etl CASCADE; CREATE SCHEMA probe_etl; CREATE TABLE probe_etl.runs (id int, estado varchar(10)); SELECT 1")
        Dim script As New ExecuteTelviZoCodeAction("INSERT INTO probe_etl.runs SELECT 7 AS id, 'ok' AS estado", "Script", Nothing)
        Engine().Execute(script)
        Assert.Equal(ActionStatus.Correct, script.Status)
        Assert.Equal("7 ok", CStr(Scalar("SELECT id || ' ' || estado FROM probe_etl.runs")))
    End Sub

End Class
