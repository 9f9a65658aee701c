' A node change event, plus a public method that raises it from outside the implementer.
Imports MindFusion.Diagramming.Wpf

Public Interface INodeNotifyChanges

    Event NodeChanged As EventHandler

    Sub RaiseNodeChanged()

End Interface
