Namespace Global.Sydadex.Sql
    ''' <summary>
    ''' Anything holding an ordered set of children of one type (folders of business items,
    ''' linked queries, paths...). The extension methods of ExtensionesDeIContainerOf work on it.
    ''' </summary>
    Public Interface IContainer(Of T)
        Property Items As IEnumerable(Of T)
    End Interface
End Namespace
