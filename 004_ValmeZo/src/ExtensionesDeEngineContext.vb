' Loads SQL variables into an EngineContext and finds catalogs in an ISharedContext, returning
' Nothing rather than throwing when the context, list or name is missing.
Imports Sydadex.Sql

Public Module ExtensionesDeEngineContext

    <System.Runtime.CompilerServices.Extension>
    Public Sub AddVariables(engine As EngineContext, vars As IEnumerable(Of ISqlVariable))
        ' Each variable is added through a separate AddVariables call, in the order given.
        For Each var In vars
            engine.AddVariables(var)
        Next
    End Sub

    <Runtime.CompilerServices.Extension()>
    Public Function FirstCatalog(engine As ISharedContext) As ICatalog
        ' A Nothing engine or catalog list yields Nothing.
        Return engine?.Catalogs.EmptyIfNull.FirstOrDefault
    End Function

    ''' <summary>
    ''' The catalog with that name, compared without case; Nothing when there is none.
    ''' </summary>
    <Runtime.CompilerServices.Extension()>
    Public Function GetCatalogByName(catalogs As IEnumerable(Of ICatalog), name As String) As ICatalog
        If catalogs Is Nothing OrElse name Is Nothing Then Return Nothing
        ' c?.Name skips Nothing entries in the list instead of throwing.
        Return catalogs.FirstOrDefault(Function(c) String.Equals(c?.Name, name, StringComparison.OrdinalIgnoreCase))
    End Function

    <Runtime.CompilerServices.Extension()>
    Public Function GetCatalogByName(engine As ISharedContext, name As String) As ICatalog
        Return engine?.Catalogs.GetCatalogByName(name)
    End Function

End Module
