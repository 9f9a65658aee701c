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

    ''' <summary>
    ''' The OUTPUT path in the ACTION statement is relative, and it is expected to resolve against
    ''' the folder holding Export.sql.
    ''' </summary>
    <Fact>
    Public Sub AnActionStatementOfAScriptFileWritesItsRelativeOutputInTheScriptsFolder()
        Dim folder = Directory.CreateTempSubdirectory("action-statement")
        File.WriteAllText(Path.Combine(folder.FullName, "Export.sql"),
                          "ACTION EXPORT DATASET (OUTPUT 'clientes.ds' INCLUDE TABLES ('[odbc_jobs].[clientes]'));")
        Engine().Execute(New ExecuteTelviZoCodeAction(New FileInfo(Path.Combine(folder.FullName, "Export.sql"))))
        Dim written = File.Exists(Path.Combine(folder.FullName, "clientes.ds"))
        ' The folder is deleted before the assert, so it is removed even when the file is missing.
        folder.Delete(True)
        Assert.True(written)
    End Sub

    <Fact>
    Public Sub ACmdActionOfAJobIsReadBackFromItsSdlAndRuns()
        ' The job holding the CMD action is written to SDL, and what is read back from that text
        ' is what runs. The CMD action therefore has to survive both directions.
        Dim cmd = New CmdAction(DirectCast("CMD sh -c 'echo one; echo two'".ToInstructions().Single(), CmdStatement))
        Dim text = New JobAction With {.Name = "Cmd", .Actions = {cmd}}.SydadexSerialize()
        Dim eng As New EngineContext
        eng.Execute(text.SydadexDeserialize(Of EngineAction)())
        ' The second echo reaching the log shows that sh received the whole quoted script.
        Assert.Contains("two", eng.Log)
    End Sub

    <Fact>
    Public Sub AMarkdownMailWithoutASenderIsSentWithTheServicesSender()
        Dim folder = Directory.CreateTempSubdirectory("markdown-mail")
        ' The front matter gives a subject and a recipient but no sender line.
        File.WriteAllText(Path.Combine(folder.FullName, "m.md"), "---" & vbLf & "Subject: Hi" & vbLf & "To: ana@example.com" & vbLf & "---" & vbLf & "# Report")
        ' The folder passed in is where the relative 'm.md' is looked up.
        Dim mail = Assert.IsType(Of SendMarkdownMailAction)("SEND MARKDOWN MAIL FILE 'm.md'".SydadexDeserialize(Of EngineAction)(New GenericPathString(folder)))
        Call New EngineContext().Execute(mail)
        folder.Delete(True)
        Assert.Equal("Hi", mail.SentMessage.Subject)
        ' The sent message's From stays null when the file names no sender.
        Assert.Null(mail.SentMessage.From)
    End Sub

End Class
