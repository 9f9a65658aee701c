' Extension methods that start loading data for the pending panels of a set. Panels are
' snapshotted and cleared, then the visible ones start asynchronously, in order of how many
' panels' selections affect them, up to the first panel that has a selection.
Imports System.Runtime.CompilerServices
Imports Sydadex.Sql

Public Module ExtensionesDeDataPanels

    ''' <summary>
    ''' Crea la select (y los dataadapters), y rellena las filas de la sheet
    ''' </summary>
    ''' <param name="panels"></param>
    ''' <remarks></remarks>
    <Extension()>
    Public Sub ExecutePending(panels As IEnumerable(Of DataPanel))

        ' ToList fixes the set once, so the clearing and the launch loop see the same panels;
        ' invisible pending panels are cleared but not started.
        Dim pendientes = panels.GetPending.ToList

        ClearData(pendientes)

        Dim ejecutando As New List(Of DataPanel)
        For Each p In pendientes.GetVisibleAndOrdered
            If Not p.IsPendingForPreviousSelection Then
                ejecutando.Add(p)
            End If
            ' The panel with a selection is still started unless it waits on a previous selection.
            ' With A (0 affecting), B (1, with selection) and C (2), A and B start and C waits.
            If p.TieneSeleccion Then
                Exit For
            End If
        Next

        ejecutando.ForEach(Sub(p) p.ExcuteAsync)

        ' In tests the call repeats while a pass starts at least one panel.
        If CurrentDomain.IsTesting AndAlso ejecutando.Count > 0 Then
            ExecutePending(panels)
        End If

    End Sub

    Private Sub ClearData(panels As IEnumerable(Of DataPanel))

        For Each panel In panels
            If panel.DataTable.Rows.Count <> 0 Then
                panel.DataTable.Rows.Clear()
            End If
            If panel.UltimoLog IsNot Nothing AndAlso panel.UltimoLog.Ejecutando Then
                panel.UltimoLog.Cancelar()
            End If
        Next

    End Sub

    <Extension()>
    Public Iterator Function GetPending(panels As IEnumerable(Of DataPanel)) As IEnumerable(Of DataPanel)

        For Each dp In panels
            Select Case dp.Estado
                Case PanelState.Pending, PanelState.PendingSelection
                    Yield dp
            End Select
        Next

    End Function

    ''' <summary>
    ''' Devuelve los paneles pendientes con la jerarquía que más pende de la selección arriba
    ''' </summary>
    ''' <param name="panels">Paneles pendientes</param>
    ''' <remarks></remarks>
    <Extension()>
    Private Iterator Function GetVisibleAndOrdered(panels As IEnumerable(Of DataPanel)) As IEnumerable(Of DataPanel)

        ' OrderBy is stable, so panels with equal counts keep their input order.
        For Each item In panels.OrderBy(Function(panel) panel.PanelsThatSelectionAffectMe.Count)
            If item.Sheet.EsVisible Then
                Yield item
            End If
        Next

    End Function


End Module
