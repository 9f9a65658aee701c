' Each step runs the SQL text from SydadexSqlCode as one non-query through the engine.
Imports Sydadex.Sql

Public MustInherit Class DeployCatalogStepAction
  Inherits EngineAction

  Public Overrides Sub Invoke(engine As EngineContext)
    Me.ExecuteNonQuery(Me.SydadexSqlCode, engine)
  End Sub

  Public MustOverride Function SydadexSqlCode() As String
End Class
