' Builds the "new table" command menu for a BulkAction and the import actions behind it. Commands
' gives one submenu per source of the bulk, and the private Commands overload fills each submenu
' with import commands chosen by the source kind. Each import command wraps an import function in
' ExecuteAndNotifyChangesAction, which refreshes the view only when the import returns True and
' the view is a Nodo. The imports append new table models to bulk.Tables after trying to load
' their columns. A failure while loading columns is passed to Box and does not stop the model from
' being appended.
Imports System.Windows
Imports System.Windows.Media.Imaging
Imports SydadexDatos

Imports ValmeZo
Imports Sydadex.Sql
Imports DorsaVel
Imports DorsaVel.Paneles

Public Module ExtensionesDeDataModel

#Region "Miembros de ISource"

    ''' <summary>
    ''' Ofrece el icono de una fuente de datos
    ''' </summary>
    <Runtime.CompilerServices.Extension>
    Public Function Icon(ByVal source As ISource) As BitmapSource
        ' IDataSource is tested first, so a source that is also a CatalogDefinition gets the data
        ' icon.
        If TypeOf source Is IDataSource Then
            Return Wpf.Recursos.BitmapImage("Resources/img/16x16/data.png")
        ElseIf TypeOf source Is CatalogDefinition Then
            Return Wpf.Recursos.BitmapImage("Resources/img/16x16/book_open.png")
        End If
        ' Any other kind of source gets no icon.
        Return Nothing
    End Function

    ''' <summary>
    ''' Ofrece una acción que, si completa con éxito, actualiza la vista
    ''' </summary>
    Private Function ExecuteAndNotifyChangesAction(
        ByVal view As FrameworkElement, ByVal action As Func(Of Boolean)) As Action(Of Object)
        ' The parameter p is ignored and action runs each time the command is invoked, so a
        ' cancelled or failed import (False) leaves the view untouched.
        Return Sub(p)
                   If action() Then
                       If TypeOf view Is Nodo Then
                           view.Cast(Of Nodo)().Actualizar()
                       End If
                   End If
               End Sub
    End Function

#End Region

    ''' <summary>
    ''' Importa tablas de base de datos en un BulkAction
    ''' </summary>
    <Runtime.CompilerServices.Extension>
    Public Function ImportDatabaseTable(ByVal bulk As BulkAction, ByVal ds As IDataSource) As Boolean
        ' Lets the user pick several tables from those listed by GetTablesInfo(ds), each shown by
        ' its FullTableName.
        Dim r = PanelSeleccionObjeto.SelectMultiple(
            New PanelSeleccionObjetoOptions(Of TableInfo)(ValmeZo.ExtensionesDeDataSource.GetTablesInfo(ds)) With {
            .ImagePath = "/Resources/img/16x16/table_sql.png", .DisplayTextPath = NameOf(TableInfo.FullTableName)})
        ' A cancelled dialog or an empty selection returns False, so nothing is added and no
        ' refresh follows.
        If r.IsAccepted AndAlso r.Value.IsNotNullOrEmpty Then
            Dim lt = r.Value.Select(Function(t)
                                        ' The full name is used to read from the source, while the
                                        ' target table keeps only the plain TableName.
                                        Return New NameTableModel With {.SourceName = ds.Name, .TableName = t.FullTableName, .TargetTableName = t.TableName}
                                    End Function).ToList
            ' The Try wraps the whole ForEach, so an error on one table skips column loading for
            ' the tables after it, yet every selected table is still appended below.
            Try
                lt.ForEach(Sub(t) t.UpdateColumnsFromSource(bulk))
            Catch ex As Exception
                Box(ex)
            End Try
            ' A new list is assigned instead of adding in place, and a Nothing Tables counts as
            ' empty; existing tables keep their order and the new ones follow.
            bulk.Tables = bulk.Tables.EmptyIfNull.Concat(lt).ToList
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Importa una consulta de base de datos en un BulkAction
    ''' </summary>
    <Runtime.CompilerServices.Extension>
    Public Function ImportDatabaseQuery(ByVal bulk As BulkAction, ByVal ds As IDataSource, p As Proyecto) As Boolean
        Dim q as New SqlTableModel with {.SourceName = ds.Name}
        ' The query model is added only when the panel's Show returns True.
        If View.PanelSqlTableModel.Show(q, ds, p) Then
            Try
                q.UpdateColumnsFromSource(bulk)
            Catch ex As Exception
                Box(ex)
            End Try
            bulk.Tables = bulk.Tables.EmptyIfNull.ConcatOne(q).ToList
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Importa una consulta desde el catalogo en un BulkAction
    ''' </summary>
    <Runtime.CompilerServices.Extension>
    Public Function ImportCatalogQuery(ByVal bulk As BulkAction, ByVal catDef As CatalogDefinition) As Boolean
        ' When CreateNewNamedQuery gives Nothing, nothing is added and False is returned.
        Dim q = catDef.CreateNewNamedQuery
        If q IsNot Nothing Then
            Dim qtm As New QueryTableModel With {
                .SourceName = catDef.Name,
                .Query = q
            }
            Try
                qtm.UpdateColumnsFromSource(bulk)
            Catch ex As Exception
                Box(ex)
            End Try
            bulk.Tables = bulk.Tables.EmptyIfNull.ConcatOne(qtm).ToList
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Ofrece los comandos de un data model
    ''' </summary>
    <Runtime.CompilerServices.Extension>
    Public Iterator Function Commands(ByVal dataModel As IDataModel, p As Proyecto, ByVal view As FrameworkElement) As IEnumerable(Of Comando)
        ' Any other kind of data model yields no commands.
        If TypeOf dataModel Is BulkAction Then
            Dim bulk = CType(dataModel, BulkAction)
            Dim l As New List(Of Comando)
            For Each ds In bulk.Sources.EmptyIfNull
                ' Each source becomes a submenu named after the source, showing its icon.
                l.Add(New Comando(ds.Name, ds.Commands(bulk, p, view)) With {.Icono = ds.Icon})
            Next
            ' A single top-level command is yielded even when Sources is empty, and its child list
            ' is then empty.
            Yield New Comando(Language.Literals.NewTable, l)
        End If
    End Function

    ''' <summary>
    ''' Ofrece los comandos de una fuente de datos
    ''' </summary>
    <Runtime.CompilerServices.Extension>
    Private Iterator Function Commands(ByVal source As ISource, ByVal bulk As BulkAction, p As Proyecto,
                                       ByVal view As FrameworkElement) As IEnumerable(Of Comando)
        If TypeOf source Is IDataSource Then
            ' The lambdas capture bulk, source and p, and they run only when the command is
            ' invoked, not while the menu is built.
            Yield New Comando(Language.Literals.ImportTable, ExecuteAndNotifyChangesAction(view, Function() bulk.ImportDatabaseTable(CType(source, IDataSource))), Nothing)
            Yield New Comando(Language.Literals.ImportQuery, ExecuteAndNotifyChangesAction(view, Function() bulk.ImportDatabaseQuery(CType(source, IDataSource), p)), Nothing)
        ElseIf TypeOf source Is CatalogDefinition Then
            Yield New Comando(Language.Literals.ImportQuery, ExecuteAndNotifyChangesAction(view, Function() bulk.ImportCatalogQuery(CType(source, CatalogDefinition))), Nothing)
        End If
    End Function

End Module
