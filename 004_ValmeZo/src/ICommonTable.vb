Imports Sydadex.Sql

<SDL("TABLE")>
Public Interface ICommonTable
    Inherits ITable

    Property DetailTableAlias As String
    Property ForeignKeys As IEnumerable(Of IForeignKey)
    Property Indexes As IEnumerable(Of TableIndex)
    ''' <summary>
    ''' IsView and SydadexSqlView are separate settable properties, and this interface does not tie
    ''' one to the other.
    ''' </summary>
    Property IsView As Boolean
    Property SydadexSqlView As ISydadexConsulta
End Interface
