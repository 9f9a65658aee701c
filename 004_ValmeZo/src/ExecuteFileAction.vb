Imports System.IO
Imports Sydadex.Sql

''' <summary>
''' Ejecuta un archivo de Sql, incluso un archivo de DNF.
''' </summary>
<Sql.SDL("EXECUTE FILE")>
<Sql.Category("Ejecución")>
Public Class ExecuteFileAction : Inherits EngineAction

    Property Name As FileInfo

    Public Overrides Sub Invoke(engine As EngineContext)
        ' Only an existing .job file runs as a deserialized sub-action. Any other file is read and
        ' parsed as script statements.
        If IsJob() Then
            SubActions.Execute(engine)
        Else
            ' A missing .job file also lands here, because IsJob needs the file to exist.
            If Not Name.Exists Then Throw New FileNotFoundException(Name.ToString)
            ' The file runs as a script: without its YAML header, its CSV, RUN and ACTION statements as their actions.
            Call New ExecuteTelviZoCodeAction(Name).Execute(engine)
        End If
    End Sub

    Private Function [IsJob]() As Boolean
        Return Name.ExistsNow AndAlso Name.FileExtension = FileExtensions.job
    End Function

    Public Overrides Function ToString() As String
        Return Name.Name
    End Function

    Protected Overrides Iterator Function CreateActions() As IEnumerable(Of EngineAction)
        ' Non-job files yield no sub-actions, since their statements are parsed at Invoke time.
        If [IsJob]() Then Yield Name.SydadexDeserialize(Of EngineAction)()
    End Function


End Class
