Namespace Global.Sydadex.Sql
    ''' <summary>
    ''' One of the elementary queries a cube is made of; it becomes one table of the cube catalog.
    ''' </summary>
    Public Interface IAtomicQuery
        Property Name As String
        Property SydadexSql As String
    End Interface
End Namespace
