Namespace Global.Sydadex.Sql
    ''' <summary>A CREATE INDEX statement.</summary>
    Public Interface IIndex
        Inherits IStatement
        ''' <summary>The table the index is on.</summary>
        ReadOnly Property TableName As IIdentifier
    End Interface
End Namespace
