Imports System.IO
Imports Sydadex.Sql
Imports ValmeZo

''' <summary>
''' Engine actions as job files and scripts hold them, run on the database of the ODBC tests and written back to SDL
''' as the job editor writes them.
''' </summary>
<Collection("ODBC database")>
Public Class EngineActionsProbeTests
    Inherits OdbcDatabaseTests

    <Fact>
    Public Sub AnActionStatementOfAScriptFileWritesItsRelativeOutputInTheScriptsFolder()
        Dim folder = Directory.CreateTempSubdirectory("action-statement")
        File.WriteAllText(Path.Combine(folder.FullName, "Export.sql"), "ACTION EXPORT DATASET (OUTPUT 'clientes.ds' INCLUDE TABLES ('[odbc_jobs].[clientes]'));")
        Engine().Execute(New ExecuteTelviZoCodeAction(New FileInfo(Path.Combine(folder.FullName, "Export.sql"))))
        Dim written = File.Exists(Path.Combine(folder.FullName, "clientes.ds"))
        folder.Delete(True)
        Assert.True(written)
    End Sub

End Class
