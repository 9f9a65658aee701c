Namespace Reports
Partial Public Class PanelFinalFilter

    Friend WithEvents txtFormula As Global.DorsaVel.Controls.EditorSydadexSQL
End Class
End Namespace
