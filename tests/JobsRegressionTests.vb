Imports Sydadex.Sql
Imports Sydadex.Etl
Imports ValmeZo

''' <summary>
''' Jobs and API resources as a user had them before the SDL keywords, the job editor's variables and the resource
''' authorizations came: a property word written by hand, a variable holding a quote, a read-and-write authorization.
''' </summary>
Public Class JobsRegressionTests
    Implements IClassFixture(Of ApiServiceFixture)

    Private ReadOnly Fixture As ApiServiceFixture

    Public Sub New(fixture As ApiServiceFixture)
        Me.Fixture = fixture
    End Sub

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

    <Fact>
    Public Sub AUserAResourceLetsReadAndWriteReadsIt()
        Dim authors = CType(CType(Fixture.Api.Catalog.ApiResourceRoot, ApiResource).Items.First, ApiResource)
        authors.Authorizations = {New Authorization("ana", AccessType.RW)}
        Try
            Assert.Equal("Borges", CStr(Fixture.Api.Get("authors/1", New AuthenticatedUser With {.Username = "ana"})("Name")))
        Finally
            authors.Authorizations = Nothing
        End Try
    End Sub

End Class

''' <summary>The database explorer on PostgreSQL through ODBC.</summary>
<Collection("ODBC database")>
Public Class JobsRegressionExplorerTests
    Inherits OdbcDatabaseTests

    <Fact>
    Public Sub AFunctionTakingAnArrayIsDropped()
        Dim ds = Source()
        Scalar("DROP SCHEMA IF EXISTS explorer_array CASCADE; CREATE SCHEMA explorer_array;
                CREATE FUNCTION explorer_array.f(x integer[]) RETURNS integer AS 'SELECT 1' LANGUAGE sql; SELECT 1")
        ds.NewEngineContext.Execute(New DropMultipleRoutinesAction(ds.GetRoutinesInfo("SchemaName='explorer_array'")))
        Assert.Empty(ds.GetRoutinesInfo("SchemaName='explorer_array'"))
    End Sub

End Class
