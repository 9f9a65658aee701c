Imports ValmeZo

Public Class DropMultipleTablesAction
    Inherits EngineAction

    Private ReadOnly Tables As IEnumerable(Of TableInfo)

    Sub New(tables As IEnumerable(Of TableInfo))
        Me.Tables = tables
    End Sub

    Public Overrides Sub Invoke(engine As EngineContext)
        For Each x In Me.SubActions()
            engine.Execute(x)
        Next
    End Sub

    Public Overrides Function ToString() As String
        Return String.Format(Language.Literals.DeleteParameterTables, Me.Tables.Count())
    End Function

    Protected Overrides Iterator Function CreateActions() As IEnumerable(Of EngineAction)
        ' ToList gathers the foreign keys of every table before the first statement is
        ' yielded.
        Dim fks = Me.Tables.SelectMany(Function(t) t.GetReferencedForeignKeys).ToList

        ' Referencing foreign keys are dropped first, so no remaining reference blocks a table
        ' drop below.
        For Each item In fks
            Yield New ExecuteNonQueryAction(item.DropSentence)
        Next

        ' Views go before the tables, as a table a view reads cannot be dropped first (PostgreSQL), and each view before the
        ' views it reads: the reverse of the order that creates them.
        Dim views = Me.Tables.Where(Function(t) t.IsView).ReferencedFirst(
            Function(v) If(v.ViewDefinition.TryToInstruction?.Identifiers, New List(Of IIdentifier)).SelectMany(
                Function(read) Me.Tables.Where(Function(r) r.IsView AndAlso r.TableName.EsIgualA(read.Name) AndAlso
                                                   (read.Schema Is Nothing OrElse r.SchemaName.EsIgualA(read.Schema)))))
        views.Reverse()
        For Each item In views.Concat(Me.Tables.Where(Function(t) Not t.IsView))
            Yield New ExecuteNonQueryAction(item.DropSql)
        Next

    End Function

End Class
