' A folder node titled with the Joins literal whose children are the table's joins, each shown as
' a NodeJoinModel naming the table and the join parent.
Imports ValmeZo
Imports ValmeZo.Language
Imports DorsaVel

Namespace View
    Public Class NodeTableModelJoinsFolder
        Inherits NodoCarpeta

        Sub New(table As ITableModel, p As Proyecto)
            Texto = Literals.Joins
            AutoExpandir = True
            ObtenedorHijos = Function()
                                 Return table.Joins
                             End Function
            ConstructorNodos = Function(col)
                                   Return New NodeJoinModel(col, table, p)
                               End Function
        End Sub

    End Class

End Namespace
