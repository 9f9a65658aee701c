' A variant of the columns node whose children are a Columns folder and a Joins folder. The
' identity builder returns them unchanged because they are already nodes.
Imports ValmeZo

Namespace View
    Public Class NodeTableModelWithColumnsAndJoins
        Inherits NodeTableModelWithColumns

        Sub New(table As ITableModel, p As Proyecto)
            MyBase.New(table, p)
            ObtenedorHijos = Function()
                                 Return {New NodeTableModelColumnsFolder(table, p),
                                         New NodeTableModelJoinsFolder(table, p)}
                             End Function
            ConstructorNodos = Function(n) n
        End Sub

    End Class

End Namespace
