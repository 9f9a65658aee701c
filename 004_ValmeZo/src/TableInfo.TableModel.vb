Imports Sydadex.Sql

''' <summary>
''' A table of a database as a table of a data model (the database's diagram): its columns and
''' its foreign keys as joins to the tables they reference.
''' </summary>
Partial Public Class TableInfo
    Implements ITableModel

    Private ReadOnly Property ITableModel_Identifier As IIdentifier Implements ITableModel.Identifier
        Get
            Return Identifier()
        End Get
    End Property

    Private ReadOnly Property ITableModel_Columns As IEnumerable(Of ICommonTableColumn) Implements ITableModel.Columns
        Get
            Return Columns
        End Get
    End Property

    Private ReadOnly Property ITableModel_Joins As IEnumerable(Of IJoinModel) Implements ITableModel.Joins
        Get
            Return ForeignKeys.EmptyIfNull.Select(Function(fk) New JoinModel With {
                                                      .ParentName = fk.ReferencedTableIdentifier.FullName,
                                                      .UsingColumnsTable = fk.Columns.EmptyIfNull.Select(Function(c) c.ColumnName).ToList}).ToList
        End Get
    End Property

End Class
