Namespace Reports
''' <summary>
''' Editor of one query column (its DataContext is the column's <see cref="QueryColumnViewModel"/>):
''' its icon, its alias and whether it is shown.
''' </summary>
Partial Public Class EditorColumna
    Inherits UserControl

    Public Sub New()
        InitializeComponent()
    End Sub
End Class
End Namespace
