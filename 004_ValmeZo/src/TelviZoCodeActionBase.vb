' Abstract action base; derived actions must supply their data tables and chart actions as
' observable collections.
Imports System.Collections.ObjectModel
Imports System.Data
Imports Crono
Imports Crono.Sql

Public MustInherit Class TelviZoCodeActionBase
    Inherits EngineAction

    Public MustOverride ReadOnly Property Tables As ObservableCollection(Of DataTable)
    Public MustOverride ReadOnly Property ChartActions As ObservableCollection(Of ChartAction)
End Class
