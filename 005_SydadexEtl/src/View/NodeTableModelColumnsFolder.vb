' A folder node titled with the Columns literal whose children are the table's columns, each built
' as a NodeTableColumnModel for the same table and project.
Imports ValmeZo
Imports ValmeZo.Language
Imports DorsaVel

Namespace View
    Public Class NodeTableModelColumnsFolder
        Inherits NodoCarpeta

        Sub New(table As ITableModel, p As Proyecto)
            Texto = Literals.Columns
            AutoExpandir = True
            ObtenedorHijos = Function()
                                 Return table.Columns
                             End Function
            ConstructorNodos = Function(col)
                                   Return New NodeTableColumnModel(col, table, p)
                               End Function
        End Sub

    End Class

End Namespace
