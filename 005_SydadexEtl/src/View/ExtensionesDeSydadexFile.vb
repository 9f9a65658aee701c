' Adds user interface behaviour for Sydadex files: a confirmed delete, an icon chosen by file
' kind, and the context command list. Commands combines the FileInfo's own commands with delete
' and exclude entries.
Imports System.Runtime.CompilerServices
Imports System.Windows.Media
Imports ValmeZo
Imports DorsaVel

Namespace View
Module ExtensionesDeSydadexFile

    <Extension>
    Public Sub AskDelete(cronofile As SydadexFile)
        ' The file is deleted only after the user confirms a question that shows the file's full
        ' path.
        If UserInteraction.Question({Literals.AskEnsureWantDeleteTheFile, cronofile.FileInfo.FullName}) Then
            cronofile.Delete()
        End If
    End Sub
    <Extension>
    Public Function Icon(sydadexFile As SydadexFile) As ImageSource
        ' The workflow check runs first, so a file that is both a workflow and a strategy gets the
        ' step icon.
        If sydadexFile.EsWorkflow Then Return Recursos.BitmapImage("/Resources/img/16x16/step.png")
        If sydadexFile.IsStrategyFile Then Return Recursos.BitmapImage("/Resources/img/16x16/lightbulb_on.png")
        Return sydadexFile.FileInfo.Icono
    End Function
    <Extension>
    Public Iterator Function Commands(sydadexFile As SydadexFile, codeView As CodeView, p As Proyecto) As IEnumerable(Of Wpf.Comando)
        ' The FileInfo commands come first; Delete and Exclude are enabled only while FileInfo is
        ' not Nothing.
        For Each c In sydadexFile.FileInfo.Commands(codeView, p)
            Yield c
        Next
        Yield New Wpf.Comando(Literals.Delete, Sub(x) sydadexFile.AskDelete(), Function(x) sydadexFile.FileInfo IsNot Nothing)
        ' A Nothing entry sits between Delete and Exclude, so consumers of this sequence must
        ' accept null items.
        Yield Nothing
        Yield New Wpf.Comando(Literals.ExcludeFromTheProject, Sub(x) sydadexFile.Exclude(), Function(x) sydadexFile.FileInfo IsNot Nothing)
    End Function

End Module
End Namespace
