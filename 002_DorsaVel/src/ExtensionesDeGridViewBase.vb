' Extension helpers for DevExpress grid views that print, export to XPS or another format through
' a save dialog, move serialized format conditions onto one column, and select or read cells. The
' export paths ask for a file first and do nothing if none comes back. The generic export checks
' whether the file is locked before building the document, then writes the file from a completion
' handler. The selection helpers handle only TableView and TreeListView and throw for any other
' view.
Imports System.IO
Imports System.Runtime.CompilerServices
Imports ValmeZo
Imports ValmeZo.Language
Imports Crono.Sql
Imports DevExpress.Printing.Core
Imports DevExpress.Xpf.Grid
Imports DevExpress.Xpf.Printing

Public Module ExtensionesDeGridViewBase
    <Extension()> Public Sub Print(view As GridDataViewBase)
        Dim link As New PrintableControlLink(view)
        ' The preview dialog is owned by the nearest Window ancestor of the view's grid control.
        link.ShowPrintPreviewDialog(view.DataControl.VisualTreeAncestor(Of Window))
    End Sub

    <Extension()> Public Sub ExportXPS(view As GridDataViewBase)
        ExportXPS(view, SaveFileDialog.SelectFile(FileExtensions.XPS))
    End Sub

    <Extension()> Private Sub ExportXPS(view As GridDataViewBase, archivo As FileInfo)
        ' A Nothing file means nothing is exported and nothing is opened afterwards.
        If archivo IsNot Nothing Then
            Dim link As New PrintableControlLink(view)
            link.ExportToXps(archivo.FullName, New DevExpress.XtraPrinting.XpsExportOptions)
            archivo.Start
        End If
    End Sub

    <Extension()> Public Sub Export(view As GridDataViewBase, ext As FileExtensions, methodName As String, OnStart As Action, OnFinish As Action)
        Export(view, SaveFileDialog.SelectFile(ext), methodName, OnStart, OnFinish)
    End Sub
    <Extension()> Private Sub Export(view As GridDataViewBase, file As FileInfo, methodName As String, OnStart As Action, OnFinish As Action)
        If file IsNot Nothing Then
            ' Opening an existing file with FileShare.None fails while another process holds it.
            ' Any failure here is reported as the file being open, and the method exits before
            ' OnStart runs, so neither callback is called.
            If file.ExistsNow Then
                Try
                    Using fs = New FileStream(file.FullName, FileMode.Open, FileAccess.ReadWrite, FileShare.None)
                    End Using
                Catch ex As Exception
                    UserInteraction.Box(String.Format(ValmeZo.Language.Literals.TheFileParameterBetweenQuotesIsOpenCloseItBeforeOverwriteIt, file.FullName))
                    Exit Sub
                End Try
            End If

            Dim link As New PrintableControlLink(view)
            ' The export runs only once the document is built. Reflection looks up a public method
            ' of the link named methodName that takes one String. If no method matches, the lookup
            ' returns Nothing and the call throws, which lands in the catch and shows the failure
            ' box. OnFinish sits outside the Try, so it runs after success or failure.
            AddHandler link.CreateDocumentFinished, Sub()
                                                        Try
                                                            link.GetType.GetMethod(methodName, {GetType(String)}).Invoke(link, file.FullName)
                                                            file.Start()
                                                        Catch ex As Exception
                                                            UserInteraction.Box(String.Format(ValmeZo.Language.Literals.CouldNotGenerateFileParameterBetweenQuotes, file.FullName))
                                                        End Try
                                                        OnFinish.Invoke
                                                    End Sub
            OnStart.Invoke()
            link.CreateDocument(True)
        End If
    End Sub

    <Extension()> Public Sub DeserializeFormatConditions(grid As DataViewBase, conditions As String, col As GridColumnBase)
        If Not conditions.IsNullOrEmpty Then
            Try
                ' The implicit conversion throws if the view is not an ITableView. That error and
                ' any layout error go to ExcepcionSilenciosa, and conditions added before the
                ' failure stay in place.
                Dim gridView As ITableView = grid
                Dim tmpGrid As New GridControl
                Dim tmpView As New TableView
                tmpGrid.View = tmpView
                ' A throwaway grid restores the serialized layout so its format conditions can be
                ' read out as objects.
                tmpGrid.RestoreLayoutFromStream(conditions.ToStream)
                ' ToList takes a snapshot because the loop removes items from the same collection.
                ' Each condition is taken out of the temporary view before it is added to the
                ' target. Conditions with a field name are retargeted to col, while those with an
                ' empty field name keep it.
                For Each condition In tmpView.FormatConditions.ToList
                    tmpView.FormatConditions.Remove(condition)
                    If Not condition.FieldName.IsNullOrEmpty Then
                        condition.FieldName = col.FieldName
                    End If
                    gridView.FormatConditions.Add(condition)
                Next
            Catch ex As Exception
                ex.ExcepcionSilenciosa
            End Try
        End If
    End Sub


    <Extension()> Public Sub UnselectColumn(view As GridDataViewBase, col As ColumnBase)
        If TypeOf view Is TableView Then
            view.Cast(Of TableView).UnselectCells(0, col, view.DataControl.VisibleRowCount - 1, col)
        ElseIf TypeOf view Is TreeListView Then
            view.Cast(Of TreeListView).UnselectCells(0, col, view.DataControl.VisibleRowCount - 1, col)
        Else
            Throw New NotImplementedException
        End If
    End Sub
    <Extension()> Public Sub SelectColumn(view As GridDataViewBase, col As ColumnBase)
        If TypeOf view Is TableView Then
            view.Cast(Of TableView).SelectCells(0, col, view.DataControl.VisibleRowCount - 1, col)
        ElseIf TypeOf view Is TreeListView Then
            view.Cast(Of TreeListView).SelectCells(0, col, view.DataControl.VisibleRowCount - 1, col)
        Else
            Throw New NotImplementedException
        End If

    End Sub
    <Extension()> Public Function GetSelectedTableCells(view As ITableView) As IEnumerable(Of CellBase)
        If TypeOf view Is TableView Then
            Return view.Cast(Of TableView).GetSelectedCells()
        ElseIf TypeOf view Is TreeListView Then
            Return view.Cast(Of TreeListView).GetSelectedCells()
        ElseIf view Is Nothing Then
            Return Nothing
        Else
            Throw New NotImplementedException
        End If
    End Function
    <Extension()> Public Function GetSelectedCellValues(view As ITableView) As IEnumerable(Of Object)
        If TypeOf view Is TableView Then
            Dim vw = DirectCast(view, TableView)
            Return (From cell In vw.GetSelectedCells() Select vw.DataControl.Cast(Of GridControl).GetCellValue(cell)).ToList
        ElseIf TypeOf view Is TreeListView Then
            Dim vw = DirectCast(view, TreeListView)
            ' Unlike the TableView branch, this query is not materialized and runs only when
            ' enumerated. Cells whose row handle maps to no node are skipped, so there can be
            ' fewer values than selected cells.
            Return (From row In (From cell In vw.GetSelectedCells() Select New With {cell, .node = vw.GetNodeByRowHandle(cell.RowHandle)}) Where row.node IsNot Nothing Select vw.GetNodeValue(row.node, row.cell.Column))
        ElseIf view Is Nothing Then
            Return Nothing
        Else
            Throw New NotImplementedException
        End If
    End Function
End Module
