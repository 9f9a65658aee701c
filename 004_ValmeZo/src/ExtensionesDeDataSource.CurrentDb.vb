Partial Public Module ExtensionesDeDataSource

    ''' <summary>
    ''' The database the source is connected to, among the databases its metadata lists; the only
    ''' one listed when there is just one.
    ''' </summary>
    <Runtime.CompilerServices.Extension>
    Public Function GetCurrentDbInfo(ds As IDataSource) As DbInfo
        Dim dbs = ds.GetAllDbInfo
        If dbs.Count <= 1 Then Return dbs.FirstOrDefault
        Dim name = ds.DbName
        Return dbs.FirstOrDefault(Function(db) db.DatabaseName.EsEquivalente(name))
    End Function

End Module
