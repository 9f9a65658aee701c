' Shared 16x16 icons for tree nodes: databases, views, key and plain columns, packages, tables and
' folders. Each one is loaded once, when the class is first used, and every node that uses it
' shares the same object.
Imports DorsaVel
Imports System.Windows.Media.Imaging

Public Class ImagenesArbol

    Public Shared ReadOnly IcoDatabase As Object = Recursos.BitmapImage("/Resources/img/16x16/data.png")
    Public Shared ReadOnly IcoVista As Object = Recursos.BitmapImage("/Resources/img/16x16/icon_databaseview.gif")
    Public Shared ReadOnly IcoCampoPk As Object = Recursos.BitmapImage("/Resources/img/16x16/icon_databasecolumnpk.png")
    Public Shared ReadOnly IcoCampo As Object = Recursos.BitmapImage("/Resources/img/16x16/icon_databasecolumn.gif")
    Public Shared ReadOnly IcoPackage As Object = Recursos.BitmapImage("/Resources/img/16x16/package.png")
    Public Shared ReadOnly IcoTabla As Object = Recursos.BitmapImage("/Resources/img/16x16/table_sql.png")
    Public Shared ReadOnly IcoFolder As Object = Recursos.BitmapImage("/Resources/img/16x16/folder.png")

End Class
