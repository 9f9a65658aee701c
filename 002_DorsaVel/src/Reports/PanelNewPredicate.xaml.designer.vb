Namespace Reports
Partial Public Class PanelNewPredicate

    Friend WithEvents treeView As Global.DorsaVel.Controls.TreeViewExtendido

    Friend WithEvents valueList As Global.DorsaVel.Controls.ControlListValores
End Class
End Namespace
