' Nodes for a table or view: its columns come from the project's execution handler. Each column
' node is greyed when no referencing catalog has business items on that column.
Imports System.Windows
Imports ValmeZo
Imports Sydadex.Sql
Imports DorsaVel

Namespace View
    Public Class NodeTableWithColumns
        Inherits Nodo

        Sub New(t As TableOrViewStatementInfo)
            MostrarComoPadre = True
            Texto = t.Name
            Icono = t.Icon.ToImageSource()
            AutoExpandir = True

            ObtenedorHijos = Function()
                                 Return t.Project.ExecutionHandler.TryGetColumnsInfo(t)
                             End Function
            ConstructorNodos = Function(col)
                                   Return New NodeTableColumn(col, t)
                               End Function
        End Sub
    End Class

    Public Class NodeTableColumn
        Inherits Nodo

        Private _Column As ColumnInfo
        Public ReadOnly Property Column As ColumnInfo
            Get
                Return _Column
            End Get
        End Property

        Sub New(col As ColumnInfo, t As TableOrViewStatementInfo)
            _Column = col
            Texto = col.ColumnName
            Icono = col.DataType.ToSqlDbDatatype.Icon
            Dim xTable = t.CreateITable

            ' Any stops at the first catalog with a match. A column used by no catalog business
            ' item gets the Silver foreground, while the others keep the default.
            If Not t.CatalogsWithReference.Any(Function(cat) cat.GetBusinessItemsByColumn(xTable, col.ColumnName).Count > 0) Then
                Foreground = Media.Brushes.Silver
            End If
        End Sub

    End Class
End Namespace
