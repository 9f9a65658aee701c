Imports Sydadex.Sql

Public Class EngineActionConverter
    Implements ITypeConverter(Of EngineAction)

    Public ReadOnly Property Convert As EngineAction Implements ITypeConverter(Of EngineAction).Convert

    Sub New(statements As IEnumerable(Of IStatement))
        ' Only a single ActionStatement converts directly. Zero statements, several statements
        ' or any other kind are wrapped in one ExecuteStatementsAction.
        If statements.Count = 1 AndAlso TypeOf statements.Single Is ActionStatement Then
            Convert = statements.Single.ConvertTo(Of EngineAction)
        Else
            Convert = New ExecuteStatementsAction(statements)
        End If
    End Sub

    Sub New(stm As IGenericObject)
        Convert = CType(stm.Value, EngineAction)
    End Sub

    Sub New(stm As ActionStatement)
        Convert = stm.Sdl.SydadexDeserialize(Of EngineAction)
    End Sub

    Sub New(stm As IQueryStatement)
        Convert = New ExecuteQueryAction(CType(stm, IStatement))
    End Sub

    ''' <summary>
    ''' Any statement that matches no more specific overload runs as a non-query action, but an
    ''' EXEC declaring its result sets is read as a query (see ExecuteQueryAction.ReturnsRows).
    ''' </summary>
    Sub New(stm As IStatement)
        Convert = If(ExecuteQueryAction.ReturnsRows(stm), New ExecuteQueryAction(stm), CType(New ExecuteNonQueryAction(stm), EngineAction))
    End Sub

End Class
