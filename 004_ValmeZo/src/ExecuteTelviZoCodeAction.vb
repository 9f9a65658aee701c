Imports System.Collections.ObjectModel
Imports System.IO
Imports Sydadex.Sql

Public Class ExecuteTelviZoCodeAction : Inherits TelviZoCodeActionBase

    Property ActionName As String
    Property Code As String

    Property StrategyFile As FileInfo

    ''' <summary>
    ''' The variables replaced in the code before it is parsed (a project's active environment's); Nothing for none.
    ''' </summary>
    Property Replacements As IEnumerable(Of Replacement)

    ''' <summary>
    ''' The folder of the file the code was read from: a job's relative paths are taken from it.
    ''' </summary>
    Private ReadOnly Folder As DirectoryInfo

    Sub New(code As String, queryName As String, strategyFile As FileInfo)
        Me.Code = code
        Me.QueryName = queryName
        Me.StrategyFile = strategyFile
    End Sub

    Sub New(file As FileInfo, Optional strategyFile As FileInfo = Nothing)
        ' The file name becomes the query name, and the YAML header is removed before the text is
        ' parsed.
        Me.New(ExtensionesParaParser.RemoveYamlHeader(ReadAllText(file)), file.Name, strategyFile)
        Folder = file.Directory
    End Sub

    Public ReadOnly _Tables As New ObservableCollection(Of DataTable)
    Public Overrides ReadOnly Property Tables As ObservableCollection(Of DataTable)
        Get
            Return _Tables
        End Get
    End Property

    Public ReadOnly _ChartActions As New ObservableCollection(Of ChartAction)
    Public Overrides ReadOnly Property ChartActions As ObservableCollection(Of ChartAction)
        Get
            Return _ChartActions
        End Get
    End Property

    Public Overrides Sub Invoke(engine As EngineContext)
        ' Tables and ChartActions are not cleared here, so each Invoke appends to them. Tables
        ' ends up with query and chart tables in execution order.
        For Each a In SubActions()
            a.Execute(engine)
            If TypeOf a Is ExecuteQueryAction Then
                Dim eq = a.Cast(Of ExecuteQueryAction)
                ' GetDataOnce clears the query's Result, so the table is held only by Tables
                ' afterwards.
                Tables.Add(eq.GetDataOnce)
            ElseIf TypeOf a Is ChartAction Then
                Dim eq = a.Cast(Of ChartAction)
                Tables.Add(eq.Table)
                ChartActions.Add(eq)
            ElseIf TypeOf a Is GridAction Then
                ' A GRID statement's rows are shown as a query's are.
                Tables.Add(a.Cast(Of GridAction).Table)
            End If
        Next
    End Sub

    Protected Overrides Function CreateActions() As IEnumerable(Of EngineAction)
        ' A job's text is one engine action in SDL (JOB (...) NAME 'Load'): it runs as that action. A variable's value is
        ' text of the SDL there, so its quotes are doubled as the SDL writes them.
        Dim sdlReplacements = Replacements?.Select(Function(r) New Replacement(r.Key, r.Value?.Replace("'", "''")))
        Dim job = [Try](Function() Code.Replace(sdlReplacements).SydadexDeserialize(Of EngineAction)(Folder))
        If job IsNot Nothing Then Return {job}
        ' Each parsed statement becomes one sub-action, in source order.
        Return Code.Replace(Replacements).ToInstructions(StrategyFile).Select(AddressOf ActionOf).ToList
    End Function

    ''' <summary>The sub-action of a statement: a CSV statement writes in the job's folder, RUN and ACTION read their paths from it.</summary>
    Private Function ActionOf(stm As IInstruccion) As EngineAction
        If TypeOf stm Is CsvStatement Then Return New CsvAction(stm, Folder)
        If TypeOf stm Is RunStatement Then Return New RunAction(stm, Folder)
        If TypeOf stm Is ActionStatement Then Return CType(stm, ActionStatement).Sdl.SydadexDeserialize(Of EngineAction)(Folder)
        Return stm.ConvertTo(Of EngineAction)
    End Function

    Public Sub ChangeSydadexSql(newSydadexSql As String)
        Me.Code = newSydadexSql
        ' Sub-actions are derived from Code, so they are dropped to be rebuilt from the new text.
        Me.ForgetSubActions()
    End Sub

    Public Overrides Function ToString() As String
        Return ExtensionesDeObject_Common.IfIsNull(ActionName, MyBase.ToString)
    End Function

End Class
