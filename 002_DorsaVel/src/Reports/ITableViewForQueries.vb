' Grid table-view contract extended with a flag telling whether columns are being selected.
Imports DevExpress.Xpf.Grid

Namespace Reports

    Public Interface ITableViewForQueries
        Inherits ITableView

        ReadOnly Property IsSelectingColumns As Boolean

    End Interface


End Namespace
