' Pairs a database with its data source, and lets each table object hand out statement builders
' already wired to that connection. SqlTable derives its name from its type's description, so the
' table name comes from the subclass declaration rather than a stored field.
Imports Sydadex.Sql

Public MustInherit Class SqlDatabase

  Public Property Connection As IDataSource

  Public Sub New()
  End Sub

  Public Sub New(ByVal connection As IDataSource)
    Me.Connection = connection
  End Sub

End Class

Public MustInherit Class SqlTable

  Public ReadOnly Property SqlDatabase As SqlDatabase

  Public Sub New(ByVal db As SqlDatabase)
    _SqlDatabase = db
  End Sub

  Public ReadOnly Property TableName As String
    Get
      Return Me.GetType.GetDescription
    End Get
  End Property

  Public ReadOnly Property Identifier As IIdentifier
    Get
      Return Me.TableName.ToIdentifier
    End Get
  End Property

  Public Overrides Function ToString() As String
    Return Me.TableName
  End Function

  ''' <summary>
  ''' Each read creates a new builder, so columns and predicates added to one never carry into the
  ''' next. The connection is taken from the database at that moment.
  ''' </summary>
  Public ReadOnly Property InsertBuilder As InsertBuilder
    Get
      Return New InsertBuilder(Me) With {.Connection = Me.SqlDatabase.Connection}
    End Get
  End Property

  Public ReadOnly Property MergeBuilder As MergeBuilder
    Get
      Return New MergeBuilder(Me) With {.Connection = Me.SqlDatabase.Connection}
    End Get
  End Property

  Public ReadOnly Property SelectBuilder As SelectBuilder
    Get
      Return New SelectBuilder(Me) With {.Connection = Me.SqlDatabase.Connection}
    End Get
  End Property

  Public ReadOnly Property DeleteBuilder As DeleteBuilder
    Get
      Return New DeleteBuilder(Me) With {.Connection = Me.SqlDatabase.Connection}
    End Get
  End Property

  Public Function ExecuteSelectCount() As Long
    Dim sql = $"SELECT count(*) FROM {Me.Identifier.FullName}"
    Return Me.SqlDatabase.Connection.ExecuteScalar(Of Long)(sql)
  End Function

End Class
