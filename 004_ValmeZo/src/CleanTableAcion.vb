' Empties or removes a table by running a DELETE, DROP TABLE IF EXISTS or TRUNCATE statement built
' from the clean mode. The shared Execute overloads skip mode None, wrap the arguments in an
' action and hand it to the engine, which leads to Invoke. Invoke logs the SQL and runs it on the
' action's connection.
Imports Crono.Sql

Public Class CleanTableAcion
    Inherits Common.EngineAction

    Property TableName As String '[Nombre de la tabla]
    Property CleanMode As CleanTableMode '[Modo de Limpiar la tabla]
    Property Connection As IDataSource

    ''' <summary>
    ''' Private, so instances come only from the shared Execute methods.
    ''' </summary>
    Private Sub New()
        'Nothing to do
    End Sub

    Public Overrides Sub Invoke(engine As EngineContext)
        Dim sqlText As String

        ' TableName is placed into the SQL text as given, so it must already be a valid table
        ' reference for the connection. Any mode value without a case here throws.
        Select Case Me.CleanMode
            Case CleanTableMode.Delete
                sqlText = String.Format("DELETE FROM {0}", Me.TableName)
            Case CleanTableMode.Drop
                sqlText = String.Format("DROP TABLE IF EXISTS {0}", Me.TableName)
            Case CleanTableMode.Truncate
                sqlText = String.Format("TRUNCATE TABLE {0}", Me.TableName)
            Case CleanTableMode.None
                sqlText = Nothing
            Case Else
                Throw New NotImplementedException
        End Select

        If sqlText IsNot Nothing Then
            Me.Connection.WaitConnection(Me.Logger, 3)
            Me.Logger.WriteLine(sqlText)
            ExecuteNonQuery(Me.Connection, sqlText, engine)
        End If

    End Sub

    Public Shared Sub Execute(tableName As String, cleantablemode As CleanTableMode, engine As EngineContext)
        Execute(tableName, cleantablemode, engine.Connection, engine)
    End Sub

    ''' <summary>
    ''' None returns before an action is created, so nothing is queued or logged.
    ''' </summary>
    Public Shared Sub Execute(tableName As String, cleantablemode As CleanTableMode, conn As IDataSource, engine As EngineContext)
        If cleantablemode = CleanTableMode.None Then Exit Sub

        Dim action = New CleanTableAcion() With {
            .TableName = tableName,
            .CleanMode = cleantablemode,
            .Connection = conn
        }

        engine.Execute(action)
    End Sub

    Public Overrides Function ToString() As String
        Return Me.CleanMode.DescriptionAttribute
    End Function

End Class
