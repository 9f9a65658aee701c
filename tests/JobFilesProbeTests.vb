Imports System.IO
Imports ValmeZo

''' <summary>
''' Job files run from another folder, on the database of the ODBC tests: a script's RUN statement reads the job
''' file named relative to the script.
''' </summary>
<Collection("ODBC database")>
Public Class JobFilesProbeTests
    Inherits OdbcDatabaseTests

    <Fact>
    Public Sub ARunStatementReadsTheJobFileNamedRelativeToTheScript()
        Dim folder = Directory.CreateTempSubdirectory("run-statement")
        Directory.CreateDirectory(Path.Combine(folder.FullName, "sub"))
        File.WriteAllText(Path.Combine(folder.FullName, "sub", "inner.job"), "SHELL COMMAND (EXECUTABLE '/bin/echo' ARGUMENTS ('from the inner job'))")
        File.WriteAllText(Path.Combine(folder.FullName, "Job.sql"), "RUN sub/inner.job")
        Dim eng = Engine()
        eng.Execute(New ExecuteTelviZoCodeAction(New FileInfo(Path.Combine(folder.FullName, "Job.sql"))))
        folder.Delete(True)
        Assert.Contains("from the inner job", eng.Log)
    End Sub

End Class
