' Tree node for an engine action inside a registered job. A JobAction becomes an expandable node
' whose nested actions are built as further nodes of this type, all sharing the same directory.
' Any other action is a leaf labelled by its ToString.
Imports ValmeZo
Imports Crono.Sql
Imports System.IO

Public Class NodeEngineAction : Inherits Nodo

    Private ReadOnly CurrentAction As EngineAction
    Private ReadOnly Directory As DirectoryInfo

    Public Sub New(action As EngineAction, dir As DirectoryInfo)

        CurrentAction = action
        Directory = dir

        If TypeOf action Is JobAction Then
            Dim job = DirectCast(action, JobAction)
            Texto = job.Name
            ObtenedorHijos = Function() job.Actions.EmptyIfNull
            ConstructorNodos = Function(j) New NodeEngineAction(j, dir)
        Else
            Texto = action.ToString
        End If

        Icono = Recursos.BitmapImage("/Resources/img/16x16/flash.png")
        ComandoDobleClick = ExecuteCommand
        Comandos = {ExecuteCommand}
        AutoLeerHijos = True

    End Sub

    Public ReadOnly Property ExecuteCommand As New Comando(Common.Language.Literals.Execute, Sub() Execute(), Nothing)

    ''' <summary>
    ''' Runs the action's CronoClone, with an engine context built from the directory given at
    ''' construction.
    ''' </summary>
    Private Sub Execute()
        Paneles.PanelEjecucion.Show(CurrentAction.CronoClone, Directory.EngineContext(Nothing))
    End Sub

End Class
