Imports Sydadex.Sql

''' <summary>
''' A table of a data model (the tables of an ETL project, the tables a bulk import designs):
''' its name, its columns and its joins to the tables it references.
''' </summary>
Public Interface ITableModel
    ReadOnly Property Identifier As IIdentifier
    ReadOnly Property Columns As IEnumerable(Of ICommonTableColumn)
    ReadOnly Property Joins As IEnumerable(Of IJoinModel)
End Interface
