Imports ValmeZo
Imports DorsaVel

Namespace View
    ''' <summary>
    ''' Tree node of one table of a data model: shows the table's full name, which is also the text
    ''' dropped into an editor.
    ''' </summary>
    Public Class NodeTableModel
        Inherits Nodo

        Public ReadOnly Property Table As ITableModel

        Public Sub New(table As ITableModel)
            Me._Table = table
            Texto = table.Identifier.FullName
            TextoDrop = table.Identifier.FullName
            Icono = Recursos.BitmapImage("/Resources/img/16x16/table_sql.png")
        End Sub

    End Class

End Namespace
