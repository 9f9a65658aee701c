Namespace Global.Sydadex.Sql
    ''' <summary>
    ''' One parsed statement of a script, with its place in the script tree.
    ''' </summary>
    Public Interface IStatement
        Inherits ISydadexSql
        ReadOnly Property Type As InstructionType
        ReadOnly Property Parent As IStatement
        ReadOnly Property MainIdentifier As IIdentifier
        ReadOnly Property Location As Location
        ''' <summary>Every object name the statement refers to, the main one included.</summary>
        Function Identifiers() As List(Of IIdentifier)
        ''' <summary>The statements nested in this one (procedure body, block, IF branches).</summary>
        ReadOnly Property Items As IEnumerable(Of IStatement)
        ''' <summary>The T-SQL batches the statement stands for.</summary>
        Function Transpile(context As Object) As IEnumerable(Of String)
        ''' <summary>Old name of SydadexSql.</summary>
        Function CronoSql() As String
    End Interface
End Namespace
