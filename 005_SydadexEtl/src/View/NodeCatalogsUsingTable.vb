' A folder node listing the project's catalogs that reference the table or view, each shown as a
' NodeCatalog searched by table or by the given column.
Imports ValmeZo
Imports Sydadex.Sql
Imports DorsaVel

Namespace View
    Public Class NodeCatalogsUsingTable
        Inherits NodoCarpeta

        Sub New(t As TableOrViewStatementInfo)
            ' With no column, the catalogs are searched at table level.
            Me.New(t, Nothing)
        End Sub

        Sub New(t As TableOrViewStatementInfo, col As ColumnInfo)
            Comandos = {ExpandAllCommand, CollapseAllCommand}
            MostrarComoPadre = False

            ObtenedorHijos = Function()
                                 ' The order follows Project.Catalogs, not CatalogsWithReference.
                                 Return t.Project.Catalogs.EmptyIfNull.Where(Function(cat) t.CatalogsWithReference.Contains(cat))
                             End Function
            ConstructorNodos = Function(cat As ICommonCatalog)
                                   Return New NodeCatalog(cat, t, col)
                               End Function
        End Sub

    End Class

End Namespace
