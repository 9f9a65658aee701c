Namespace Global.Sydadex.Sql
    ''' <summary>
    ''' A LOAD statement: writes the rows of Source into TargetTable the way EtlType says.
    ''' </summary>
    Public Interface IEtlStatement
        Inherits IStatement
        ReadOnly Property TargetTable As IIdentifier
        ReadOnly Property EtlType As EtlType
        ReadOnly Property Source As IQueryStatement
        ReadOnly Property Columns As IEnumerable(Of IColumn)
        ReadOnly Property IdentityColumn As String
        ReadOnly Property IsIdentityColumnClustered As Boolean
        ReadOnly Property IdentitySchemaColumn As IColumn
        ReadOnly Property AddBusinessKey As Boolean
        ''' <summary>The table the load declares for its target, if any.</summary>
        ReadOnly Property CreateTable As ICreateTable
        ''' <summary>The target is created from the load when it does not exist.</summary>
        ReadOnly Property AddCreateTable As Boolean
    End Interface
End Namespace
