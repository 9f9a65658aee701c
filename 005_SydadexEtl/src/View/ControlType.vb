' Choice between showing items in a grid or in a tree view.
Namespace View
Public Enum ControlType
    Grid
    TreeView
End Enum
End Namespace
