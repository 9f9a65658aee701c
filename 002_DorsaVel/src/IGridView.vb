' Extends the DevExpress table view with search and developer-option flags, data access, column
' and cell-text queries, and export events. The Raise methods exist because an event can only be
' raised from inside the class that implements it.
Imports DevExpress.Xpf.Grid
Imports System.Data

Public Interface IGridView
    Inherits DevExpress.Xpf.Grid.ITableView

    Property ShowSearchControl As Boolean
    Property ShowDeveloperOptions As Boolean

    ReadOnly Property DataTable As DataTable

    ReadOnly Property AllowChanges As Boolean

    ReadOnly Property GridColumns As IEnumerable(Of GridColumnBase)

    Function GetCellText(ByVal rowHandle As Integer, ByVal visibleColumnIndex As Integer) As String

    Event ExportStartedEvent As EventHandler
    Event ExportFinishedEvent As EventHandler

    Sub RaiseExportStarted()
    Sub RaiseExportFinished()

End Interface
