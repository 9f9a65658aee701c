Namespace Global.Sydadex.Sql
    ''' <summary>
    ''' Old name of IStatement: the same statements, seen with parent and children typed as
    ''' IInstruccion.
    ''' </summary>
    Public Interface IInstruccion
        Inherits IStatement
        Shadows ReadOnly Property Parent As IInstruccion
        Function SubInstrucciones() As IEnumerable(Of IInstruccion)
    End Interface
End Namespace
