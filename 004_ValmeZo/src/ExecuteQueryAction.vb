Imports ValmeZo.Language
Imports Sydadex.Sql

''' <summary>
''' Ejecuta una sentencia SELECT (es decir una consulta) retornando los resultados del objetivo especificado.
''' </summary>
Public Class ExecuteQueryAction : Inherits EngineAction

    Friend ReadOnly Statement As Sql.IStatement
    Sub New(query As IStatement)
        ' Only query statements are accepted, so Invoke always has a query to run.
        If Not ReturnsRows(query) Then
            Throw New SydadexException(Literals.InstructionNotASELECTStatement)
        Else
            Me.Statement = query
        End If
    End Sub

    ''' <summary>
    ''' True for a query, and for an EXEC that declares the rows it returns (EXEC ... WITH RESULT
    ''' SETS ((columns))): a batch whose rows come from dynamic SQL is sent as one such EXEC.
    ''' </summary>
    Friend Shared Function ReturnsRows(stm As Sql.IStatement) As Boolean
        If TypeOf stm Is Sql.IQueryStatement Then Return True
        If stm.Type <> InstructionType.Exec Then Return False
        Dim t = SqlToken.Tokenize(stm.SydadexSql)
        Return Enumerable.Range(0, Math.Max(0, t.Count - 3)).Any(Function(i) t(i).IsWord("WITH") AndAlso t(i + 1).IsWord("RESULT") AndAlso t(i + 2).IsWord("SETS") AndAlso t(i + 3).IsSymbol("("))
    End Function

    ''' <summary>
    ''' Tabla con los resultados de la consulta.
    ''' </summary>
    Property Result As DataTable
    ''' <summary>
    ''' Si se configura como <c>True</c> se ignorará el límite de filas máximo que se deberían traer en la consulta; por motivos de seguridad.
    ''' </summary>
    Public Property IgnoreMaxRowsLimit As Boolean = False

    Public Overrides Sub Invoke(engine As EngineContext)
        Dim cnx = ActualConnection(engine)
        Dim req1 = New SydadexSqlExecutionRequest(Statement, engine)
        ' The row-limit choice travels with this request alone, not with the engine.
        req1.IgnoreMaxRowsLimit = IgnoreMaxRowsLimit
        Result = ExecuteQuery(cnx, req1, engine)
    End Sub

    Private Function ActualConnection(engine As EngineContext) As IDataSource
        ' Statements implementing ISydadexConsulta choose their own connection. Others use the
        ' engine's.
        If TypeOf Statement Is ISydadexConsulta Then
            Return Statement.Cast(Of ISydadexConsulta).ActualConnection(engine)
        Else
            Return engine.Connection
        End If
    End Function

    Public Function GetDataOnce() As DataTable
        ' Result is cleared on read, so a second call returns Nothing until the query runs again.
        Dim r = Result
        Result = Nothing
        Return r
    End Function

    Public Function [GetData](engine As EngineContext) As DataTable
        ' The query runs again on every call. No earlier result is reused.
        Me.Execute(engine)
        Return GetDataOnce()
    End Function

End Class
