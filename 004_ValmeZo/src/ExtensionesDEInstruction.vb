' Unwraps a statement that is an IGenericObject holding an EngineAction; any other statement or
' wrapped value yields Nothing.
Imports System.Runtime.CompilerServices
Imports Sydadex.Sql

Public Module ExtensionesDEInstruction

    <Extension()> Public Function TryToEngineAction(ins As IStatement) As EngineAction
        If TypeOf ins Is IGenericObject Then
            Dim current = ins.Cast(Of IGenericObject).Value
            Return If(TypeOf current Is EngineAction, DirectCast(current, EngineAction), Nothing)
        End If
        Return Nothing
    End Function

End Module
