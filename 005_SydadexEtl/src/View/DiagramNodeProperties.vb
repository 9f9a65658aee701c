' Builds a diagram node whose child nodes are built the same way, with the same project and
' diagram. Its context menu holds the project's default instruction commands, and links between
' nodes add no commands.
Imports ValmeZo
Imports Sydadex.Sql
Imports DorsaVel
Imports DevExpress.Xpf.Bars
Imports System.Collections.Generic

Namespace View

    Public Class DiagramNodeProperties
        Inherits DiagramNodeBase

        Public Sub New(project As Proyecto, sqlDiagram As IDiagram, diagram As MindFusion.Diagramming.Wpf.Diagram)
            MyBase.New(sqlDiagram, diagram)
            ' Each sub-diagram node repeats this constructor, so every level gets the same context
            ' menu.
            ConstructorHijos = Function(subDiagram) New DiagramNodeProperties(project, subDiagram, diagram)
            Dim commandsPopup = New DevExpress.Xpf.Bars.PopupMenu()
            ExtensionesDeTabla.AddDefaultInstructionCommandsToPopUp(Me, project.DefaultExecutionOptions(), commandsPopup, MyBase.Text)
            BarManager.SetDXContextMenu(Me, commandsPopup)
        End Sub

        Protected Overrides Function LinkCommands(link As MindFusion.Diagramming.Wpf.DiagramLink, join As JoinBase) As IEnumerable(Of Comando)
            Return {}
        End Function

    End Class

End Namespace
