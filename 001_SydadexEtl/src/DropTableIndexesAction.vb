Imports ValmeZo

Public Class DropTableIndexesAction
    Inherits Common.EngineAction

    Private ReadOnly Table As Sql.IIdentifier
    Private ReadOnly Indexes As IEnumerable(Of Common.TableIndex)

    ''' <summary>
    ''' Takes the identifier from the statement info's MainIdentifier and passes it to the other
    ''' constructor.
    ''' </summary>
    Public Sub New(table As TableStatementInfo, indexes As IEnumerable(Of Common.TableIndex))
        Me.New(table.MainIdentifier, indexes)
    End Sub

    Public Sub New(table As Sql.IIdentifier, indexes As IEnumerable(Of Common.TableIndex))
        Me.Table = table
        Me.Indexes = indexes
    End Sub

    ''' <summary>
    ''' Does no work of its own; the index drops happen in the sub-actions handed to
    ''' SubActions.Execute.
    ''' </summary>
    Public Overrides Sub Invoke(engine As Common.EngineContext)
        MyBase.SubActions.Execute(engine)
    End Sub

    Protected Overrides Function CreateActions() As IEnumerable(Of Common.EngineAction)
        ' Each index builds its own drop action for the table's identifier. An empty list
        ' gives no sub-actions.
        Return Me.Indexes.Select(Function(index) index.DropAction(Me.Table)).ToList
    End Function

    Public Overrides Function ToString() As String
        ' The number placed into the formatted literal is read from SubActions, not counted from
        ' Indexes directly.
        Return String.Format(Common.Language.Literals.DeleteParameterRelationships, MyBase.SubActions.Count)
    End Function

End Class
