Imports System.Runtime.CompilerServices
Namespace Global.Sydadex.Sql
    ''' <summary>Which audit columns a kind of load fills (as LOAD writes them).</summary>
    Public Module ExtensionesDeEtlType

        <Extension>
        Public Function AuditInserts(etl As EtlType) As Boolean
            Return {EtlType.Insert, EtlType.Upsert, EtlType.Merge, EtlType.EraseInsert, EtlType.EraseAllInsert}.Contains(etl)
        End Function

        <Extension>
        Public Function AuditUpdates(etl As EtlType) As Boolean
            Return {EtlType.Update, EtlType.Upsert, EtlType.Merge}.Contains(etl)
        End Function
    End Module
End Namespace
