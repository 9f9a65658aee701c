' Shows an engine action as a tree node whose children are the actions it called, each built
' unselected. The icon follows the action's status until the action finishes.
Imports System.Windows.Media.Imaging
Imports ValmeZo
Imports Crono.Sql

Public Class NodeActionLog
    Inherits Nodo

    Public ReadOnly Property Action As EngineAction

    Sub New(action As EngineAction)
        Me.New(action, True)
    End Sub
    Sub New(action As EngineAction, isSelected As Boolean)
        MyBase.MostrarComoPadre = True
        Me.Action = action
        ' Falls back to the flash icon when the status has no image.
        Icono = action.ExecutionStatus.Image16.IfIsNull(Recursos.BitmapImage("/Resources/img/16x16/flash.png"))
        MyBase.Texto = action.ToString
        MyBase.IsSelected = isSelected
        MyBase.AutoExpandir = True

        MyBase.ObtenedorHijos = Function(a) action.CalledActions

        MyBase.ConstructorNodos = Function(a) New NodeActionLog(a, False)

        If Not Me.Action.IsFinished Then AddHandler action.StatusChanged, AddressOf OnStatusChanged
    End Sub

    Private Sub OnStatusChanged(action As EngineAction, status As ExecutionStatus)
        ' The icon is updated asynchronously through the node's dispatcher, and the handler
        ' detaches once the action reports finished.
        Dispatcher.BeginInvoke(
            Sub()
                Icono = action.ExecutionStatus.Image16.IfIsNull(Recursos.BitmapImage("/Resources/img/16x16/flash.png"))
            End Sub)

        If Me.Action.IsFinished Then
            RemoveHandler Me.Action.StatusChanged, AddressOf OnStatusChanged
        End If
    End Sub
End Class
