Imports DevExpress.Xpf.Grid
Imports DorsaVel.Paneles
Imports DevExpress.Xpf.Bars
Imports ValmeZo
Imports ValmeZo.Language
Imports Sydadex.Sql
Namespace View
Partial Class PanelReportProperties
End Class
End Namespace
