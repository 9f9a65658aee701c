Imports System.IO
Imports Sydadex.Sql
Imports ValmeZo

''' <summary>
''' SQL Server administration jobs and the live database's metadata, tried as their users run them:
''' a restore job read back from its SDL, and the routines of a dbo schema.
''' </summary>
<Collection("ODBC database")>
Public Class SqlAdminTests
    Inherits OdbcDatabaseTests

    <Fact>
    Public Sub ARestoreJobReadFromItsSdlFindsTheBackupInItsSourceFolder()
        Dim folder = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), $"restore-{Guid.NewGuid():N}"))
        Dim bak = BackupDatabaseAction.GetFilename(folder, "Sales", Date.Today, "bak")
        File.WriteAllText(bak.FullName, "bak")
        Dim job As New RestoreDatabaseWithReplaceAction With {.Target = New DatasourceSqlServer With {.Server = "db1", .DatabaseName = "Sales"},
            .Source = New RestoreSource(folder), .SourceDatabaseName = "Sales"}
        Dim read = DirectCast(job.SydadexSerialize.SydadexDeserialize(Of EngineAction), RestoreDatabaseWithReplaceAction)
        Assert.Equal(bak.FullName, read.GetDatabaseBakFile(New EngineContext).FullName)
        folder.Delete(True)
    End Sub

    <Fact>
    Public Sub RoutinesOfTheDboSchemaAreListedWithoutItsSystemOnes()
        Scalar("CREATE SCHEMA IF NOT EXISTS dbo;
                CREATE OR REPLACE PROCEDURE dbo.load_admin() AS $$ BEGIN END $$ LANGUAGE plpgsql;
                CREATE OR REPLACE PROCEDURE dbo.sp_admin() AS $$ BEGIN END $$ LANGUAGE plpgsql;
                SELECT 1")
        Dim routines = Source().GetRoutinesInfo("SchemaName='dbo' AND RoutineName LIKE '%admin'")
        Assert.Equal({"[dbo].[load_admin]"}, routines.Select(Function(r) r.FullName))
    End Sub

End Class
