Imports DevExpress.Xpf.Grid
Imports DorsaVel.Paneles
Imports DevExpress.Xpf.Bars
Imports ValmeZo
Imports ValmeZo.Language
Imports Sydadex.Sql
Imports Sydadex.Gantts
Imports DevExpress.Xpf.Charts

Namespace View
Partial Class PanelReport
End Class
End Namespace
