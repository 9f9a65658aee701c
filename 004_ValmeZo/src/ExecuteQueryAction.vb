Imports ValmeZo.Language
Imports Sydadex.Sql

''' <summary>
''' Ejecuta una sentencia SELECT (es decir una consulta) retornando los resultados del objetivo especificado.
''' </summary>
Public Class ExecuteQueryAction : Inherits EngineAction

    Friend ReadOnly Statement As Sql.IStatement
    Sub New(query As IStatement)
        ' Only query statements are accepted, so Invoke always has a query to run.
        If Not TypeOf query Is Sql.IQueryStatement Then
            Throw New SydadexException(Literals.InstructionNotASELECTStatement)
        Else
            Me.Statement = query
        End If
    End Sub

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
