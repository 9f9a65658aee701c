Imports Alternet.Editor.Wpf

Namespace View
Partial Public Class FileEditorMD

End Class
End Namespace
