Namespace Global.Sydadex.Sql
    Public Interface ICreateProcedure
        Inherits IStatement
        ReadOnly Property Name As IIdentifier
        ReadOnly Property CreateProcedureName As String
        ''' <summary>The entry point of the project's flow.</summary>
        ReadOnly Property IsMain As Boolean
        ReadOnly Property Loads As IEnumerable(Of IEtlStatement)
        ReadOnly Property TargetTables As IEnumerable(Of IIdentifier)
        ''' <summary>Written without a name: named after the table its body loads.</summary>
        ReadOnly Property Autonamed As Boolean
        ReadOnly Property BodyTableName As String
    End Interface
End Namespace
