' Runs a piece of TelviZo code or markdown inside the engine. CreateActions builds exactly one
' inner action and keeps it in Action: a markdown transform that writes to a temporary file under
' the project's folder name, or a code execution that uses the project's strategy file. Invoke
' sets up markdown options when needed and then executes that one action. Tables, ChartActions and
' OpenFile read their results from whichever inner action was built.
Imports System.Collections.ObjectModel
Imports ValmeZo
Imports Sydadex.Sql

''' <summary>
''' Invocador del motor para ejecutar una acción con código telvizo o en markdown interpretado con el motor TelviZo
''' </summary>
Public Class TelviZoCodeAction
    Inherits TelviZoCodeActionBase

    Private ReadOnly Code As String

    Private ReadOnly Name As String

    Private ReadOnly IsMarkdown As Boolean

    Private ReadOnly Project As Proyecto

    Private Action As EngineAction

    Public Overrides ReadOnly Property Tables As ObservableCollection(Of DataTable)
        Get
            ' This is Nothing before CreateActions sets Action, and whenever Action is not a code
            ' execution.
            Return If(TypeOf Me.Action Is ExecuteTelviZoCodeAction, Me.Action.Cast(Of ExecuteTelviZoCodeAction).Tables, Nothing)
        End Get
    End Property

    Public Overrides ReadOnly Property ChartActions As ObservableCollection(Of ChartAction)
        Get
            Return If(TypeOf Me.Action Is ExecuteTelviZoCodeAction, Me.Action.Cast(Of ExecuteTelviZoCodeAction).ChartActions, Nothing)
        End Get
    End Property

    Public ReadOnly Property OpenFile As IO.FileInfo
        Get
            Return If(TypeOf Me.Action Is NiceMarkdownTransformAction, Me.Action.Cast(Of NiceMarkdownTransformAction).OutputFile, Nothing)
        End Get
    End Property

    Sub New(code As String, name As String, isMarkdown As Boolean, proj As Proyecto)
        Me.Code = code
        Me.Name = name
        Me.IsMarkdown = isMarkdown
        Me.Project = proj
    End Sub

    Public Overrides Sub Invoke(engine As EngineContext)
        If Me.IsMarkdown Then
            engine.MarkdownOptions = New MarkdownOptions()
            engine.MarkdownOptions.AddDevExpressReferences()
        End If
        ' Single() throws unless CreateActions yields exactly one action, and the markdown options
        ' must already be set when it runs.
        Me.SubActions().Single().Execute(engine)
    End Sub

    Protected Overrides Function CreateActions() As IEnumerable(Of EngineAction)
        If Me.IsMarkdown Then
            Dim outputFile = TempDirectory.CombineDirectory(Me.Project.Carpeta.Name).Combine(Me.Name, FileExtensions.md)
            Me.Action = New NiceMarkdownTransformAction(Me.Code, outputFile)
        Else
            Me.Action = New ExecuteTelviZoCodeAction(Me.Code, Me.Name, Me.Project.StrategyFile)
        End If
        Return New EngineAction() {Me.Action}
    End Function

End Class
