' Sends one statement to a data source as a non-query. Invoke picks the connection and gives
' CREATE DATABASE a copy without a default database. It returns early for LOGGER and STRATEGY
' statements. Otherwise it passes a request built from the statement and engine to
' ExecuteNonQuery.
Imports Sydadex.Sql

Public Class ExecuteNonQueryAction : Inherits EngineAction

    Property Connection As Sql.IDataSource
    Dim Sentence As Sql.IStatement

    Sub New(sydadexSql As String)
        Me.New(sydadexSql.ToInstruction)
    End Sub

    Sub New(sentence As Sql.IStatement)
        Me.Sentence = sentence
    End Sub

    Public Overrides Sub Invoke(engine As EngineContext)
        Dim cnx = Connection.IfIsNull(engine.Connection)
        If Sentence.Type = InstructionType.CreateDatabase Then cnx = cnx.CloneWithoutDefaultDatabase()
        ' LOGGER name and STRATEGY name make no T-SQL: nothing is sent.
        If Sentence.Type = InstructionType.Logger OrElse Sentence.Type = InstructionType.Strategy Then Return
        Dim req = New SydadexSqlExecutionRequest(Sentence, engine)
        Me.ExecuteNonQuery(cnx, req, engine)
    End Sub

    Public Overrides Function ToString() As String
        Try
            Dim sydadexSql = Sentence.SydadexSql.TrimEnd
            If sydadexSql.Lineas.Count = 1 Then
                Return sydadexSql
            Else
                ' The length test runs on the untrimmed-inside text, newlines included. Under 40
                ' characters, the lines are joined with spaces. Otherwise the joined text is cut
                ' to its first 40 characters and "(...)" is added.
                If sydadexSql.Length < 40 Then
                    Return sydadexSql.Lineas.JoinSpace
                Else
                    Return sydadexSql.Lineas.JoinSpace.Left(40) & "(...)"
                End If
            End If
        Catch ex As Exception
            ' Any failure reading the statement's text falls back to the base description.
            Return MyBase.ToString
        End Try
    End Function

End Class
