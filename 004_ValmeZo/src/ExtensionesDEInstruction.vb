Imports System.Runtime.CompilerServices
Imports Sydadex.Sql

Public Module ExtensionesDEInstruction

    ''' <summary>
    ''' Returns Nothing, rather than throwing, unless the statement is a generic object whose value
    ''' is an EngineAction.
    ''' </summary>
    <Extension()> Public Function TryToEngineAction(ins As IStatement) As EngineAction
        If TypeOf ins Is IGenericObject Then
            Dim current = ins.Cast(Of IGenericObject).Value
            Return If(TypeOf current Is EngineAction, DirectCast(current, EngineAction), Nothing)
        End If
        Return Nothing
    End Function

    <Extension()> Public Function MainTables(proc As ICreateProcedure) As IEnumerable(Of String)
        Return proc.Loads.Select(Function(etl) etl.MainIdentifier.FullName)
    End Function

    <Extension()> Public Function ReferencedTables(proc As ICreateProcedure) As IEnumerable(Of String)
        ' Tables read by any load of the procedure, each listed once and sorted.
        Return proc.Loads.SelectMany(Function(etl) etl.ReferencedTables).Distinct.Ordered
    End Function

    ''' <summary>
    ''' A null load or null identifier list gives an empty sequence. The load's own target table is
    ''' left out.
    ''' </summary>
    <Extension()> Public Function ReferencedTables(load As IEtlStatement) As IEnumerable(Of String)
        If load Is Nothing Then Return {}
        Dim principal = If(load.TargetTable Is Nothing, Nothing, load.TargetTable.FullName)
        Return load.Identifiers.EmptyIfNull.Select(Function(i) i.FullName).ExceptOne(principal).Distinct.Ordered
    End Function

End Module
