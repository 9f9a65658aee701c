Imports Alternet.Editor
Imports ValmeZo.Language
Imports ValmeZo
Namespace Paneles
Partial Public Class PanelSqlExecutionRequest

End Class
End Namespace
