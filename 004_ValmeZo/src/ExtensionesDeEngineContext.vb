Imports Sydadex.Sql

Public Module ExtensionesDeEngineContext

    <System.Runtime.CompilerServices.Extension>
    Public Sub AddVariables(engine As EngineContext, vars As IEnumerable(Of ISqlVariable))
        ' Variables are added one at a time, in sequence order.
        For Each var In vars
            engine.AddVariables(var)
        Next
    End Sub

    <Runtime.CompilerServices.Extension()>
    Public Function FirstCatalog(engine As ISharedContext) As ICatalog
        ' A null engine or a null catalog list gives Nothing instead of throwing.
        Return engine?.Catalogs.EmptyIfNull.FirstOrDefault
    End Function

End Module
