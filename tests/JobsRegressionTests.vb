Imports Sydadex.Sql
Imports ValmeZo

''' <summary>
''' Jobs as a user had them before the SDL keywords and the job editor's variables came: a property word written by
''' hand, a variable holding a quote.
''' </summary>
Public Class JobsRegressionTests

    ''' <summary>ZIP stands for ZipFiles, though ZIP TO is the keyword of the zip action.</summary>
    <Fact>
    Public Sub ABackupWrittenByHandWithZipIsRead()
        Dim job = Assert.IsType(Of JobAction)("JOB (BACKUP (ZIP FALSE)) NAME 'Backup'".SydadexDeserialize(Of EngineAction)())
        Assert.False(Assert.IsType(Of BackupAction)(job.Actions.Single).ZipFiles)
    End Sub

    ''' <summary>A job run from the job editor gets the variables' values as they are, quotes included.</summary>
    <Fact>
    Public Sub AJobWithAVariableHoldingAQuoteRuns()
        Dim run As New ExecuteTelviZoCodeAction("JOB (SHELL COMMAND (EXECUTABLE '/bin/echo' ARGUMENTS ('$(Owner)'))) NAME 'Load'", "Load.job", Nothing) With {
            .Replacements = {New Replacement("$(Owner)", "O'Brien")}}
        Dim engine As New EngineContext
        engine.Execute(run)
        Assert.Equal(ActionStatus.Correct, run.Status)
        Assert.Contains("O'Brien", engine.Log)
    End Sub

End Class
