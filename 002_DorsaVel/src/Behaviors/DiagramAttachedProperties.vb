' Defines an attached Boolean flag AvoidRepeatSameTable on a MindFusion Diagram, defaulting to
' False. It has no change callback, so it only stores a value for other code to read.
Option Strict Off
Imports MindFusion.Diagramming.Wpf
Imports System.Windows

Namespace Behaviors
Public NotInheritable Class DiagramAttachedProperties

    Public Shared ReadOnly AvoidRepeatSameTableProperty As DependencyProperty = _
        DependencyProperty.RegisterAttached("AvoidRepeatSameTable",
                                            GetType(Boolean),
                                            GetType(DiagramAttachedProperties),
                                            New FrameworkPropertyMetadata(False))

    Public Shared Function GetAvoidRepeatSameTable(item As Diagram) As Boolean
        ' Option Strict Off lets the Object from GetValue convert implicitly to Boolean.
        Return item.GetValue(AvoidRepeatSameTableProperty)
    End Function

    Public Shared Sub SetAvoidRepeatSameTable(item As Diagram, value As Boolean)
        item.SetValue(AvoidRepeatSameTableProperty, value)
    End Sub

End Class
End Namespace
