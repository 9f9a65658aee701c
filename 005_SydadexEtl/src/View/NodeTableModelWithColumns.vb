' A table node that lists its columns directly, without folders, and offers only a command that
' clears the primary key.
Imports ValmeZo
Imports ValmeZo.Language
Imports DorsaVel

Namespace View
    Public Class NodeTableModelWithColumns
        Inherits NodeTableModel

        Sub New(table As ITableModel, p As Proyecto)
            MyBase.New(table)

            MostrarComoPadre = False
            ObtenedorHijos = Function()
                                 Return table.Columns
                             End Function
            ConstructorNodos = Function(col)
                                   Return New NodeTableColumnModel(col, table, p)
                               End Function
            ' This replaces, rather than extends, any commands set by the base class; the field
            ' initializer has already run after MyBase.New.
            Comandos = {ClearKeyCommand}
        End Sub

        Private _ClearKeyCommand As Comando =
            New Comando(Literals.DeleteKey, Sub() ClearKey(), Function() TypeOf Table Is TableModel)

        Public ReadOnly Property ClearKeyCommand As Comando
            Get
                Return _ClearKeyCommand
            End Get
        End Property

        Private Sub ClearKey()
            ' Every column's IsPk is cleared first, and only then is the node refreshed.
            For Each col In Table.Columns
                col.IsPk = False
            Next

            Me.Actualizar
        End Sub
    End Class

End Namespace
