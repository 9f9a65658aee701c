' Turns a markdown string with NiceMarkdownTransform and writes the result as XML to the output
' file, creating its folder first; an unset output file throws before anything is written.
Imports System.IO

Public Class NiceMarkdownTransformAction
    Inherits EngineAction

  Sub New(md As String, outputFile As FileInfo)
    _Markdown = md
    Me.OutputFile = outputFile
  End Sub

  Public Property OutputFile As FileInfo
  Public ReadOnly Property Markdown As String
  Public Overrides Sub Invoke(engine As EngineContext)
    If OutputFile Is Nothing Then Throw New Exception(ValmeZo.Language.Literals.TheDestinationFileOutputMustBeDefined)
    OutputFile.Directory.CreateIfNotExists
    OutputFile.WriteText(Markdown?.NiceMarkdownTransform(engine).ToXml)
  End Sub

End Class
