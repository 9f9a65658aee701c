' Drops a given set of constraints from one table. CreateActions makes one
' DropTableConstraintAction per constraint, each against the same table identifier, and Invoke
' runs them. The TableStatementInfo constructor passes on only the table's main identifier.
Imports ValmeZo

Public Class DropTableConstraintsAction
    Inherits Common.EngineAction

    Private ReadOnly Table As Sql.IIdentifier
    Private ReadOnly Constraints As IEnumerable(Of Common.TableConstraint)

    Public Sub New(table As TableStatementInfo, fks As IEnumerable(Of Common.TableConstraint))
        Me.New(table.MainIdentifier, fks)
    End Sub

    Public Sub New(table As Sql.IIdentifier, fks As IEnumerable(Of Common.TableConstraint))
        Me.Table = table
        Me.Constraints = fks
    End Sub

    Public Overrides Sub Invoke(engine As Common.EngineContext)
        MyBase.SubActions.Execute(engine)
    End Sub

    Protected Overrides Function CreateActions() As IEnumerable(Of Common.EngineAction)
        Return Me.Constraints.Select(Function(fk) New Common.DropTableConstraintAction(Me.Table, fk)).ToList
    End Function

    Public Overrides Function ToString() As String
        Return String.Format(Common.Language.Literals.DeleteParameterRelationships, MyBase.SubActions.Count)
    End Function

End Class
