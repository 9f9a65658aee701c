Imports System.IO
Imports DralaZa
Imports Sydadex.Sql
Imports ValmeZo

''' <summary>
''' Actions the job editor offers, saved in a job and read back from its SDL.
''' </summary>
Public Class JobSdlKeywordsTests

    ''' <summary>
    ''' Each action with the properties a user sets on it in the job editor.
    ''' </summary>
    Private Shared Function ActionsAsSet() As EngineAction()
        ' One data source serves as connection, bulk source and disconnect target, so a job
        ' holding the bulk action refers to it twice.
        Dim source As New DatasourceGeneric With {.Name = "ventas", .ConnectionString = "Driver={PostgreSQL Unicode};Server=db;Database=ventas"}
        ' The bucket carries credentials, so their properties are part of what the SDL round trip
        ' has to keep.
        Dim bucket As New AmazonS3Bucket("docs") With {.Credentials = New AmazonKey With {.AccessKey = "AKIA", .SecretKey = "secret"}}
        Dim file As New FileInfo(Path.Combine(Path.GetTempPath, "ventas.csv"))
        ' Each action type appears exactly once, because the theory picks its action with Single
        ' by type.
        Return {New DownloadFileFromS3Action With {.Bucket = bucket, .File = file, .Path = "in/ventas.csv"},
                New CopyFileFromS3ToS3Action With {.Bucket = bucket, .SourcePath = "in/ventas.csv", .TargetPath = "done/ventas.csv"},
                New DisconnectEveryoneAction With {.Connection = source, .DatabaseName = "Ventas"},
                New BulkInsertTableAction With {.Connection = source, .Source = source, .Data = "SELECT [Cliente] FROM [Ventas]".ToSydadexConsulta,
                                                .DropIfExists = True, .CreateIfNotExists = True, .TargetTable = "dbo.Clientes".ToIdentifier}}
    End Function

    <Theory>
    <InlineData(GetType(DownloadFileFromS3Action))>
    <InlineData(GetType(CopyFileFromS3ToS3Action))>
    <InlineData(GetType(DisconnectEveryoneAction))>
    <InlineData(GetType(BulkInsertTableAction))>
    Public Sub AJobHoldingTheActionIsReadBackWithItAndItsProperties(actionType As Type)
        ' Single throws if ActionsAsSet holds none, or more than one, of the given type. That
        ' keeps the InlineData types and the array in step.
        Dim job As New JobAction With {.Name = "Nightly", .Actions = {ActionsAsSet().Single(Function(a) a.GetType Is actionType)}}
        Dim text = job.SydadexSerialize()

        ' IsType returns the value typed as JobAction, so its Actions can be read without a cast.
        Dim back = Assert.IsType(Of JobAction)(text.SydadexDeserialize(Of EngineAction)())
        Assert.IsType(actionType, back.Actions.Single)
        ' Serializing the read-back job to identical text shows that every property set in
        ' ActionsAsSet was read back, not only the action's type.
        Assert.Equal(text, back.SydadexSerialize())
    End Sub

End Class
