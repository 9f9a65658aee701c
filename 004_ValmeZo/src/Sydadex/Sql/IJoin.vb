Namespace Global.Sydadex.Sql
    Public Interface IJoin
        ''' <summary>
        ''' Table1 and Table2 are functions rather than properties; TableAlias1, UsingColumnsTable1
        ''' and their 2 partners pair with them by number.
        ''' </summary>
        Function Table1() As ITable
        Function Table2() As ITable
        Property TableAlias1 As String
        Property TableAlias2 As String
        Property Catalog As ICatalog
        Property JoinType As JoinType
        Property Predicate As IExpression
        Property UsingColumnsTable1 As IEnumerable(Of String)
        Property UsingColumnsTable2 As IEnumerable(Of String)
    End Interface
End Namespace
