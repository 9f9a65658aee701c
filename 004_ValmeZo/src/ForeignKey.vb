' Describes a foreign key built either from a ForeignKeyInfo or from explicit values. It can
' produce its own drop statement and check itself against the key of the same name on a table.
' That check compares serialized forms, so any difference in the serialization is reported as a
' change. A key missing from the table is reported as no longer existing.
Imports Crono.Sql

''' <summary>
''' Implementación genérica de la clase.
''' </summary>
Public Class ForeignKey
    Implements IForeignKey

    ''' <summary>
    ''' Not part of IForeignKey; DropSentence depends on it, so it must be set before calling that
    ''' method.
    ''' </summary>
    Public Property Table As Sql.IIdentifier
    Public Property Name As String Implements IForeignKey.Name
    Public Property ReferencedTableName As String Implements IForeignKey.ReferencedTableName
    Public Property ColumnNames As IEnumerable(Of String) Implements IForeignKey.ColumnNames
    Public Property ReferencedColumnNames As IEnumerable(Of String) Implements IForeignKey.ReferencedColumnNames
    Public Property IsNullable As Boolean Implements IForeignKey.IsNullable
    Public Property UpdateRule As String Implements IForeignKey.UpdateRule
    Public Property DeleteRule As String Implements IForeignKey.DeleteRule

    ''' <summary>
    ''' Any value other than the exact text NO ACTION counts as a delete rule; an empty or Nothing
    ''' DeleteRule is no rule.
    ''' </summary>
    Public Function HasDeleteRule() As Boolean
        Return DeleteRule <> "" AndAlso DeleteRule <> "NO ACTION"
    End Function

    Public Sub New()
    End Sub
    Public Sub New(fk As ForeignKeyInfo)
        Table = fk.TableIdentifier
        Name = fk.ForeignKeyName
        ' Both name lists are projected from the same fk.Columns sequence in the same order, so
        ' position i in ColumnNames pairs with position i in ReferencedColumnNames; ToList takes a
        ' snapshot.
        ColumnNames = fk.Columns.Select(Function(c) c.ColumnName).ToList
        ' The referenced table is kept only as its FullName text, unlike Table, which keeps the
        ' identifier.
        ReferencedTableName = fk.ReferencedTableIdentifier.FullName
        ReferencedColumnNames = fk.Columns.Select(Function(c) c.ReferencedColumnName).ToList
        IsNullable = fk.IsNullable
        UpdateRule = fk.UpdateRule
        DeleteRule = fk.DeleteRule
    End Sub

    Public Sub New(table As Sql.IIdentifier, name As String, tableColumns As IEnumerable(Of String), referencedTableName As String, referencedColumns As IEnumerable(Of String), isNullable As Boolean, updateRule As String, deleteRule As String)
        Me.Table = table
        Me.Name = name
        ' The sequences are stored as given, so a lazy sequence stays lazy and is evaluated again
        ' on each enumeration.
        Me.ColumnNames = tableColumns
        Me.ReferencedTableName = referencedTableName
        Me.ReferencedColumnNames = referencedColumns
        Me.IsNullable = isNullable
        Me.UpdateRule = updateRule
        Me.DeleteRule = deleteRule
    End Sub

    Public Overrides Function ToString() As String
        Return Name
    End Function

    Public Function DropSentence() As String
        Return DropForeignKeySql(Table, Name)
    End Function

    Public Iterator Function GetProblems(dbTable As ICommonTable) As IEnumerable(Of String)
        ' Name matching is exact and takes the first match. If no key matches, the result is
        ' Nothing; a match that is not a ForeignKey makes CType throw InvalidCastException.
        Dim dbFK = CType(dbTable.ForeignKeys.Where(Function(c) c.Name = Me.Name).FirstOrDefault, ForeignKey)
        If dbFK Is Nothing Then
            Yield String.Format(Language.Literals.TheForeignKeyParameterBetweenQuotesNoLongerExists, Me.Name)
        Else
            ' Comparing the serialized text catches a difference in any serialized property
            ' without listing the properties one by one.
            Dim olderSerialization = dbFK.CronoSerialize
            Dim newSerialization = Me.CronoSerialize
            If olderSerialization <> newSerialization Then
                ' The message shows the table's current definition through dbFK, not this
                ' instance.
                Yield String.Format(Language.Literals.TheForeignKeyParameterBetweenQuotesHasChangedColonParameter, Me.Name, dbFK.SqlDescription)
            End If
        End If
    End Function

End Class
