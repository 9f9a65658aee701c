Namespace Reports
Partial Public Class PanelOrderBy

    Friend WithEvents ControlOrdenacion As Global.DorsaVel.Reports.ControlOrdenacionConsulta
End Class
End Namespace
