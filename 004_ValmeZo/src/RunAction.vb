' Runs the actions stored in another file. The constructor resolves the RUN statement's file name
' against the optional folder. CreateActions deserializes that file into one EngineAction, and
' Invoke executes it as a sub-action.
Imports System.IO
Imports System.Runtime.CompilerServices
Imports Crono.Sql


<SDL("RUN")>
<Category("Ejecución")>
Public Class RunAction
    Inherits EngineAction

    Public Property File As FileInfo

    Sub New(runStm As RunStatement, Optional folder As DirectoryInfo = Nothing)
        File = runStm.FileName.ToFileInfo(New GenericPathString(folder))
    End Sub

    Public Sub New()
    End Sub

    Public Overrides Sub Invoke(engine As EngineContext)
        Execute(SubActions, engine)
    End Sub

    Public Overrides Function ToString() As String
        Return NoTranslate($"RUN {File.Name}")
    End Function

    Protected Overrides Iterator Function CreateActions() As IEnumerable(Of EngineAction)
        Yield File.CronoDeserialize(Of EngineAction)()
    End Function

End Class
