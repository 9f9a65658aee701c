' TableInfo describes one table or view in a data source: its names and type, plus its columns,
' indexes, foreign keys and constraints. Those four lists are fetched lazily from DataSource,
' filtered by schema and table name, and cached until a Forget method clears them. Load fills all
' four caches at once from a DatabaseInfo instead. Name lookups and the generated DROP and ALTER
' TABLE scripts all read from these caches, so they reflect whatever was last loaded.
Imports System.Text.Json.Serialization
Imports Crono.Sql

Partial Public Class TableInfo
    Inherits ItemInfo(Of CronoViews.Tables)

    ''' <summary>
    ''' Set only by the row constructor, so a table built from an identifier needs Load before its
    ''' lazy lists are read.
    ''' </summary>
    Public ReadOnly Property DataSource As IDataSource

    Public Property DatabaseName As String

    Public Property PrimaryKeyConstraintName As String

    Public Property SchemaName As String

    Public Property TableName As String

    Public Property TableType As String

    Public Property ViewDefinition As String

    ''' <summary>
    ''' A table known by its name only (for instance one a script creates), with no data source.
    ''' </summary>
    Public Sub New(identifier As IIdentifier)
        ' A Nothing identifier leaves SchemaName and TableName as Nothing through the
        ' null-conditional access.
        Me.SchemaName = identifier?.Schema
        Me.TableName = identifier?.Name
        ' Any TableType other than exactly "VIEW" makes IsView false and the drop methods emit
        ' table statements.
        Me.TableType = "TABLE"
    End Sub

    Public Sub New(row As DataRow, ds As IDataSource)

        MyBase.New(row)
        Me.DataSource = ds
    End Sub

    <JsonIgnore>
    Public ReadOnly Property IsView As Boolean
        Get
            Return Me.TableType = "VIEW"
        End Get
    End Property

    Public Function Identifier() As IIdentifier

        ' Builds a bracketed name and parses it afresh on each call, e.g. schema dbo and table
        ' Orders give "[dbo].[Orders]".
        Return $"[{Me.SchemaName }].[{Me.TableName }]".ToIdentifier()
    End Function

    <JsonIgnore>
    Public ReadOnly Property FullTableName As String
        Get
            Return Me.Identifier.FullName
        End Get
    End Property

    Private Function Filter() As String

        ' Shared by all four lazy loaders; quotes are doubled so a name such as O'Brien becomes
        ' 'O''Brien' inside the literal.
        Return $"SchemaName='{EscapeQuotes(Me.SchemaName)}' AND TableName='{EscapeQuotes(Me.TableName)}'"
    End Function

    Private Shared Function EscapeQuotes(value As String) As String
        ' Nothing is returned unchanged rather than failing on Replace.
        If value Is Nothing Then
            Return value
        End If
        Return value.Replace("'", "''")
    End Function

    ''' <summary>
    ''' Nothing means not yet loaded; each of the four caches follows this rule.
    ''' </summary>
    Private _Columns As List(Of ColumnInfo)

    Public ReadOnly Property Columns As List(Of ColumnInfo)
        Get
            If Me._Columns Is Nothing Then
                Me._Columns = DataSource.GetColumnsInfo(Me.Filter())
                ' Gives every fetched column a back-reference to this table, as Load does.
                Me._Columns.ForEach(Sub(c) c.Table = Me)
            End If
            Return Me._Columns
        End Get
    End Property

    Private _Indexes As List(Of IndexInfo)

    Public ReadOnly Property Indexes As List(Of IndexInfo)
        Get
            If Me._Indexes Is Nothing Then
                Me._Indexes = DataSource.GetIndexesInfo(Me.Filter())
            End If
            Return Me._Indexes
        End Get
    End Property

    Private _ForeignKeys As List(Of ForeignKeyInfo)

    Public ReadOnly Property ForeignKeys As List(Of ForeignKeyInfo)
        Get
            If Me._ForeignKeys Is Nothing Then
                ' Materialised with ToList so the cached value is a list like the other three
                ' caches.
                Me._ForeignKeys = DataSource.GetForeignKeysInfo(Me.Filter()).ToList()
            End If
            Return Me._ForeignKeys
        End Get
    End Property

    Private _Constraints As List(Of ConstraintInfo)

    Public ReadOnly Property Constraints As List(Of ConstraintInfo)
        Get
            If Me._Constraints Is Nothing Then
                Me._Constraints = DataSource.GetConstraintsInfo(Me.Filter())
            End If
            Return Me._Constraints
        End Get
    End Property

    Public Function GetForeignKeys() As List(Of ForeignKey)
        ' New ForeignKey wrappers are built on every call; only the underlying info list is
        ' cached.
        Return (From fk In Me.ForeignKeys Select New ForeignKey(fk)).ToList
    End Function

    Public Function GetReferencedForeignKeys() As List(Of ForeignKey)
        ' Not cached: asks DataSource on every call, using the identifier rather than the filter
        ' string.
        Dim lista = DataSource.GetReferencedForeignKeysMetadata(Me.Identifier)
        Return (From fk In lista Select New ForeignKey(fk)).ToList
    End Function

    Public Function GetConstraints() As List(Of TableConstraint)
        ' Booleans sort True first when descending, so the primary key comes first, then foreign
        ' keys, then the rest by name; e.g. CK_a, FK_b, PK_c gives PK_c, FK_b, CK_a.
        Dim constr = (From info In Me.Constraints
                      Let constraint = New TableConstraint(info)
                      Order By constraint.IsPrimaryKey Descending,
                          constraint.IsForeignKey Descending,
                          constraint.Name
                      Select constraint).ToList
        Return constr
    End Function

    Public Function GetIndexes() As List(Of TableIndex)
        Return (From index In Me.Indexes Select New TableIndex(index)).ToList
    End Function

    Public Function FindColumn(ByVal columnName As Object) As ColumnInfo
        ' The Object argument goes through CStr, so a Nothing argument is compared as a Nothing
        ' string.
        Return (From c In Me.Columns Where c.ColumnName.EsEquivalente(CStr(columnName)) Select c).FirstOrDefault
    End Function

    Public Function FindForeignKeyInfo(ByVal name As Object) As ForeignKeyInfo
        Return (From c In Me.ForeignKeys Where c.ForeignKeyName.EsEquivalente(CStr(name)) Select c).FirstOrDefault
    End Function

    Public Function ContainsColumn(ByVal columnName As Object) As Boolean
        ' Passes an Object, so this calls the Object overload of FindColumn and may trigger the
        ' lazy column fetch.
        Return Me.FindColumn(columnName) IsNot Nothing
    End Function

    Public Function DropSql() As String
        If Me.IsView Then
            ' Views and tables need different DROP statements, chosen by TableType.
            Return Me.Identifier.DropViewSql
        Else
            Return Me.Identifier.DropTableSql

        End If
    End Function

    Public Function DropIfExistsSql() As String
        If Me.IsView Then
            Return Me.Identifier.DropViewIfExistsSql

        Else
            Return Me.Identifier.DropTableIfExistsSql

        End If
    End Function

    ''' <summary>
    ''' Cargar la informacion en memoria de todos los indices, columnas y llave foranes, constraints
    ''' </summary>
    Public Sub Load(ByVal db As DatabaseInfo)
        ' Replaces all four caches from database-wide lists without touching DataSource; matching
        ' here is exact equality on schema and table, unlike the EsEquivalente lookups.
        Me._Indexes = (From item In db.AllIndexes
                       Where item.SchemaName = Me.SchemaName And item.TableName = Me.TableName
                       Select item).ToList
        Me._Columns = (From item In db.AllColumns
                       Where item.SchemaName = Me.SchemaName And item.TableName = Me.TableName
                       Select item).ToList
        ' Same back-reference as the lazy Columns getter.
        Me._Columns.ForEach(Sub(c) c.Table = Me)
        Me._ForeignKeys = (From item In db.AllForeignKeys
                           Where item.SchemaName = Me.SchemaName And item.TableName = Me.TableName
                           Select item).ToList

        Me._Constraints = (From item In db.AllConstraints
                           Where item.SchemaName = Me.SchemaName And item.TableName = Me.TableName
                           Select item).ToList

    End Sub

    ''' <summary>
    ''' The next read of Columns fetches again from DataSource.
    ''' </summary>
    Public Sub ForgetColumns()
        Me._Columns = Nothing
    End Sub

    Public Sub ForgetIndexes()
        Me._Indexes = Nothing
    End Sub

    Public Sub ForgetForeignKeys()
        Me._ForeignKeys = Nothing
    End Sub

    Public Sub ForgetConstraints()
        Me._Constraints = Nothing
    End Sub

    ''' <summary>
    ''' Clears all four caches, so every list is fetched again on its next use.
    ''' </summary>
    Public Sub ForgetAll()
        Me.ForgetIndexes()
        Me.ForgetColumns()
        Me.ForgetForeignKeys()
        Me.ForgetConstraints()
    End Sub

    Public Function FindIndex(name As String) As IndexInfo
        Return (From ix In Me.Indexes Where ix.IndexName.EsEquivalente(name) Select ix).FirstOrDefault
    End Function

    Public Function FindConstraint(name As String) As ConstraintInfo
        Return (From c In Me.Constraints Where c.ConstraintName.EsEquivalente(name) Select c).FirstOrDefault
    End Function

    Public Function FindColumn(name As String) As ColumnInfo
        Return (From c In Me.Columns
                Where c.ColumnName.EsEquivalente(name)
                Select c).FirstOrDefault
    End Function

    ''' <summary>
    ''' Compares the target columns with the cached columns, indexes and constraints, and returns
    ''' newline-separated ALTER statements without running them; the result is empty when nothing
    ''' differs.
    ''' </summary>
    Public Function AlterTableColumnAsQuery(etl As IEtlStatement, ByVal targetColumns As IEnumerable(Of IColumn)) As String

        Dim tbl = Me.Identifier
        Dim sb As New Text.StringBuilder()
        ' Columns marked BkMark make up the wanted business key.
        Dim bks = (From col In targetColumns Where col.BkMark).ToList

        Dim bkconstr As ConstraintInfo = Nothing
        ' An existing business key constraint that no longer matches is dropped, and clearing
        ' bkconstr signals that it must be recreated after the column loop.
        If etl.AddBusinessKey Then
            bkconstr = Me.FindConstraint(Me.BusinessKeyName)
            If bkconstr IsNot Nothing AndAlso Not bkconstr.IsBkEqual(Me, bks) Then
                sb.AppendLine(bkconstr.DropConstraintSql)
                bkconstr = Nothing
            End If
        End If

        For Each c In targetColumns
            ' Primary key columns are never altered by this script.
            If Not c.IsPK Then

                ' Computed columns are dropped if present and re-added every time, whether or not
                ' the expression changed.
                If c.ComputedExpression IsNot Nothing Then
                    If Me.ContainsColumn(c.Name) Then
                        sb.AppendLine($"ALTER TABLE {tbl.FullName } DROP COLUMN [{c.Name }]")
                    End If
                    sb.AppendLine($"ALTER TABLE {tbl.FullName } ADD [{c.Name }] AS {c.ComputedExpression.CronoSql }")

                ElseIf c.HasDataType Then
                    ' Non-computed columns without a data type produce no statement.
                    Dim tablacol = Me.FindColumn(c.Name)
                    If tablacol Is Nothing Then
                        ' A missing column is added with its type, nullability and an optional
                        ' DEFAULT clause.
                        Dim newColumnDefinition As New List(Of String)({c.TypeNullableDefinition})
                        If c.DefaultValue IsNot Nothing Then
                            newColumnDefinition.Add($"DEFAULT {c.DefaultValue }".NoTranslate)
                        End If
                        sb.AppendLine($"ALTER TABLE {tbl.FullName } ADD {newColumnDefinition.JoinSpace}")

                    ElseIf tablacol.NeedsAlteration(Me, c) Then
                        ' An index on the column can block ALTER COLUMN, so the default-named
                        ' index is dropped first; it is not recreated here.
                        Dim defIndx = Me.FindIndex(tbl.DefaultIndexName(c.Name))
                        If defIndx IsNot Nothing Then
                            sb.AppendLine(defIndx.DropSql)
                        End If
                        Dim alteredColumnDefinition As New List(Of String)({c.TypeNullableDefinition})

                        If tablacol.DefaultConstraintName IsNot Nothing Then
                            ' The old default constraint is dropped before altering and re-added
                            ' after the ALTER when the target has a default.
                            sb.AppendLine($"ALTER TABLE {tbl.FullName } DROP CONSTRAINT [{tablacol.DefaultConstraintName }]")
                        End If

                        If c.UniqueIndexType IsNot Nothing Then
                            alteredColumnDefinition.Add(c.UniqueIndexType)
                        End If

                        If c.IsFK Then
                            Dim fkname As String = c.ForeignKey.GetForeignKeyName(tbl, c.Name)

                            ' An existing foreign key with the same generated name is dropped,
                            ' because the FK definition is added again in the ALTER COLUMN.
                            If tablacol.ForeignKey?.Name = fkname Then
                                sb.AppendLine($"ALTER TABLE {tbl.FullName } DROP CONSTRAINT [{fkname }]")
                            End If

                            alteredColumnDefinition.Add(c.ForeignKey.CronoSQL())
                        End If
                        sb.AppendLine($"ALTER TABLE {tbl.FullName } ALTER COLUMN {alteredColumnDefinition.JoinSpace}")
                        If c.DefaultValue IsNot Nothing Then
                            sb.AppendLine($"ALTER TABLE {tbl.FullName } ADD DEFAULT {c.DefaultValue } FOR [{c.Name }]")
                        End If

                    End If
                End If

            End If
        Next
        ' The business key is added only when none was kept, at least one column is marked and the
        ' ETL statement asks for it; a matching existing key leaves bkconstr set, so nothing is
        ' added.
        If bkconstr Is Nothing And Not bks.IsEmpty And etl.AddBusinessKey Then
            Dim cad = BusinessKeyDefinition(Me.Identifier(), bks)
            sb.AppendLine($"ALTER TABLE {tbl.FullName } ADD {cad}")
        End If

        Return sb.ToString
    End Function

    Public Function BusinessKeyName() As String
        ' Derived from the identifier, so it changes when SchemaName or TableName changes.
        Return Me.Identifier.TableBusinessKeyName
    End Function

End Class
