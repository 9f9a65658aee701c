' A read-only Item, covariant so a derived-type node fits a base-typed reference.
Imports MindFusion.Diagramming.Wpf

Public Interface INodeReorganizable(Of Out T)

    ReadOnly Property Item As T

End Interface
