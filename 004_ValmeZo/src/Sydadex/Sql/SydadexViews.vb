Namespace Global.Sydadex.Sql

    ''' <summary>
    ''' Vistas de metadatos del lenguaje (Crono$Tables, Crono$Columns...). Cada enumeración da las
    ''' columnas de su vista, que ItemInfo(Of T) lee por nombre.
    ''' </summary>
    Public Class SydadexViews

        ''' <summary>
        ''' Names adds this text in front of every view name, and Definition cuts it off with
        ''' Substring(Prefix.Length). Changing it changes both the names that are recognised and the
        ''' case labels they reach.
        ''' </summary>
        Public Const Prefix As String = "Crono$"

        ''' <summary>
        ''' Its member names are the column aliases of the "databases" query in Definition, read by
        ''' name. A member renamed here needs the same alias renamed in the query.
        ''' </summary>
        Public Enum Databases
            DatabaseName
            CreationDate
            CompatibilityLevel
            CollationName
            UserAccess
            IsReadOnly
            IsAutoShrink
            State
            RecoveryModel
            Containment
            IsSystemDatabase
        End Enum

        ''' <summary>
        ''' These are the aliases of the "schemas" query. Its four counts are worked out per schema
        ''' name from INFORMATION_SCHEMA.TABLES and ROUTINES.
        ''' </summary>
        Public Enum Schemas
            DatabaseName
            SchemaName
            SchemaOwner
            CharacterSet
            ViewsCount
            TablesCount
            FunctionsCount
            ProceduresCount
            TotalObjects
        End Enum

        ''' <summary>
        ''' These are the aliases of the "tables" query. TableType is only 'VIEW' or 'TABLE', and
        ''' PrimaryKeyConstraintName is NULL for a table without a primary key.
        ''' </summary>
        Public Enum Tables
            DatabaseName
            SchemaName
            TableName
            TableType
            PrimaryKeyConstraintName
            ViewDefinition
        End Enum

        ''' <summary>
        ''' These columns are read from either the "columns" query (SQL Server catalog) or the
        ''' "ansicolumns" query (INFORMATION_SCHEMA). Both give these aliases, except
        ''' DefaultConstraintName and IsIdentity, which only the first gives.
        ''' </summary>
        Public Enum Columns
            DatabaseName
            SchemaName
            TableName
            ColumnName
            IsPk
            Position
            ColumnDefault
            DefaultConstraintName
            IsNullable
            DataType
            MaxLength
            NumericPrecision
            NumericScale
            DatetimePrecision
            IsIdentity
            CollationName
        End Enum

        ''' <summary>
        ''' These are the aliases of the "constraints" query, which gives one row per constraint.
        ''' ColumnCount and ColumnName summarise its key columns.
        ''' </summary>
        Public Enum Constraints
            DatabaseName
            SchemaName
            ConstraintName
            TableSchemaName
            TableName
            ConstraintType
            IsDeferrable
            InitiallyDeferred
            ColumnCount
            ColumnName
        End Enum

        ''' <summary>
        ''' These are the aliases of the "constraintscolumns" query, which gives one row per
        ''' constraint column with its position in the key.
        ''' </summary>
        Public Enum ConstraintsColumns
            DatabaseName
            SchemaName
            ConstraintName
            TableSchemaName
            TableName
            ColumnName
            Position
        End Enum

        ''' <summary>
        ''' Both the "foreignkeys" and "ansiforeignkeys" queries give all these aliases, with one
        ''' row per pair of referencing and referenced column.
        ''' </summary>
        Public Enum ForeignKeys
            SchemaName
            ForeignKeyName
            UpdateRule
            DeleteRule
            TableSchemaName
            TableName
            ColumnName
            OrdinalPosition
            IsNullable
            DataType
            ReferencedPrimaryKeyName
            ReferencedSchemaName
            ReferencedTableName
            ReferencedColumnName
            ReferencedOrdinalPosition
            IsDisabled
        End Enum

        ''' <summary>
        ''' These are the aliases of the "indexes" query. IsClustered and IsUnique hold words
        ''' ('CLUSTERED', 'UNIQUE', or an empty string), not booleans.
        ''' </summary>
        Public Enum Indexes
            SchemaName
            TableName
            IndexName
            IsClustered
            IsUnique
            IsPrimaryKey
            IsDisabled
            ColumnsCount
            ColumnName
            ConstraintName
        End Enum

        ''' <summary>
        ''' These are the aliases of the "routines" query. They are read by name, so the order here
        ''' need not follow the query, where SpecificName comes last.
        ''' </summary>
        Public Enum Routines
            DatabaseName
            SchemaName
            RoutineName
            SpecificName
            RoutineType
            RoutineDefinition
            LastAltered
        End Enum

        ''' <summary>
        ''' These are the columns of the "routineparameters" query, with one row per parameter of a
        ''' routine.
        ''' </summary>
        Public Enum Parameters
            DatabaseName
            SchemaName
            RoutineName
            SpecificName
            Position
            ParameterMode
            ParameterName
            DataType
            MaxLength
            NumericPrecision
            NumericScale
            DatetimePrecision
            DataTypeWithLenght
        End Enum

        ''' <summary>
        ''' After SchemaName and TableName come the Audit...Column members, in the same order as the
        ''' roles array of the "logtable" query that builds those aliases.
        ''' </summary>
        Public Enum LogTable
            SchemaName
            TableName
            AuditIdColumn
            AuditParentIdColumn
            AuditRootIdColumn
            AuditStartDateColumn
            AuditEndDateColumn
            AuditDescriptionColumn
            AuditRowsCountColumn
            AuditMessageErrorColumn
            AuditUserColumn
            AuditSpidColumn
        End Enum

        ''' <summary>
        ''' Consulta que da las filas de una vista de metadatos (Crono$Tables...), para usarla como tabla
        ''' derivada: SELECT * FROM (definición) AS [Crono$Tables]. Las vistas Ansi*, Schemas, Tables,
        ''' Constraints, ConstraintsColumns, Routines y RoutineParameters leen INFORMATION_SCHEMA, que
        ''' tienen SQL Server, PostgreSQL y MariaDB; Databases, Columns, ForeignKeys, Indexes y LogTable
        ''' leen el catálogo de SQL Server. Nothing si el nombre no es de una vista.
        ''' </summary>
        Public Shared Function Definition(viewName As String) As String
            ' Checking Contains first ensures the name, once cleaned, is one of Names. So it
            ' starts with Prefix, and the Substring below cannot fail.
            If Not Contains(viewName) Then Return Nothing
            ' For "[dbo].[Crono$Tables]", splitting on dots keeps "[Crono$Tables]". Trimming the
            ' brackets gives "Crono$Tables", and cutting the 6 characters of Prefix leaves
            ' "Tables", which is matched as "tables".
            Dim name = viewName.Split("."c).Last().Trim("["c, "]"c, """"c).Substring(Prefix.Length)
            ' The match ignores case, so "crono$TABLES" reaches the same query as "Crono$Tables".
            Select Case name.ToLowerInvariant()
                Case "databases"
                    ' A database with database_id from 1 to 4 is flagged as a system database.
                    ' IsSystemDatabase is cast to bit so it reads as a boolean.
                    Return "SELECT d.name AS DatabaseName, d.create_date AS CreationDate, d.compatibility_level AS CompatibilityLevel, " &
                           "d.collation_name AS CollationName, d.user_access_desc AS UserAccess, d.is_read_only AS IsReadOnly, " &
                           "d.is_auto_shrink_on AS IsAutoShrink, d.state_desc AS State, d.recovery_model_desc AS RecoveryModel, " &
                           "d.containment_desc AS Containment, CAST(CASE WHEN d.database_id <= 4 THEN 1 ELSE 0 END AS bit) AS IsSystemDatabase " &
                           "FROM sys.databases d"
                Case "schemas"
                    ' The four counts filter only by schema name, not by catalog. Anything in
                    ' TABLES that is not of type 'VIEW' counts as a table.
                    Return "SELECT s.CATALOG_NAME AS DatabaseName, s.SCHEMA_NAME AS SchemaName, s.SCHEMA_OWNER AS SchemaOwner, " &
                           "s.DEFAULT_CHARACTER_SET_NAME AS CharacterSet, " &
                           "(SELECT COUNT(*) FROM INFORMATION_SCHEMA.TABLES t WHERE t.TABLE_SCHEMA = s.SCHEMA_NAME AND t.TABLE_TYPE = 'VIEW') AS ViewsCount, " &
                           "(SELECT COUNT(*) FROM INFORMATION_SCHEMA.TABLES t WHERE t.TABLE_SCHEMA = s.SCHEMA_NAME AND t.TABLE_TYPE <> 'VIEW') AS TablesCount, " &
                           "(SELECT COUNT(*) FROM INFORMATION_SCHEMA.ROUTINES r WHERE r.ROUTINE_SCHEMA = s.SCHEMA_NAME AND r.ROUTINE_TYPE = 'FUNCTION') AS FunctionsCount, " &
                           "(SELECT COUNT(*) FROM INFORMATION_SCHEMA.ROUTINES r WHERE r.ROUTINE_SCHEMA = s.SCHEMA_NAME AND r.ROUTINE_TYPE = 'PROCEDURE') AS ProceduresCount " &
                           "FROM INFORMATION_SCHEMA.SCHEMATA s"
                Case "tables"
                    ' MAX turns the primary-key constraints of a table into a single value, which
                    ' is NULL when there is none. The LEFT JOIN leaves ViewDefinition NULL for
                    ' tables. Rows from the information_schema and pg_catalog schemas are left
                    ' out.
                    Return "SELECT t.TABLE_CATALOG AS DatabaseName, t.TABLE_SCHEMA AS SchemaName, t.TABLE_NAME AS TableName, " &
                           "CASE WHEN t.TABLE_TYPE = 'VIEW' THEN 'VIEW' ELSE 'TABLE' END AS TableType, " &
                           "(SELECT MAX(c.CONSTRAINT_NAME) FROM INFORMATION_SCHEMA.TABLE_CONSTRAINTS c WHERE c.TABLE_SCHEMA = t.TABLE_SCHEMA " &
                           "AND c.TABLE_NAME = t.TABLE_NAME AND c.CONSTRAINT_TYPE = 'PRIMARY KEY') AS PrimaryKeyConstraintName, " &
                           "v.VIEW_DEFINITION AS ViewDefinition FROM INFORMATION_SCHEMA.TABLES t LEFT JOIN INFORMATION_SCHEMA.VIEWS v " &
                           "ON v.TABLE_SCHEMA = t.TABLE_SCHEMA AND v.TABLE_NAME = t.TABLE_NAME WHERE t.TABLE_SCHEMA NOT IN ('information_schema', 'pg_catalog')"
                Case "columns"
                    ' max_length is in bytes, so nchar and nvarchar lengths are halved:
                    ' nvarchar(50) has max_length 100 and gives 50. For nvarchar(max), max_length
                    ' is -1, which is not above 0, so it stays -1. Only user tables and views
                    ' ('U', 'V') are listed.
                    Return "SELECT DB_NAME() AS DatabaseName, s.name AS SchemaName, o.name AS TableName, c.name AS ColumnName, " &
                           "CAST(CASE WHEN EXISTS (SELECT 1 FROM sys.index_columns ic JOIN sys.indexes i ON i.object_id = ic.object_id AND i.index_id = ic.index_id " &
                           "WHERE i.is_primary_key = 1 AND ic.object_id = c.object_id AND ic.column_id = c.column_id) THEN 1 ELSE 0 END AS bit) AS IsPk, " &
                           "c.column_id AS Position, OBJECT_DEFINITION(c.default_object_id) AS ColumnDefault, dc.name AS DefaultConstraintName, " &
                           "c.is_nullable AS IsNullable, TYPE_NAME(c.user_type_id) AS DataType, " &
                           "CASE WHEN TYPE_NAME(c.system_type_id) IN ('nchar', 'nvarchar') AND c.max_length > 0 THEN c.max_length / 2 ELSE c.max_length END AS MaxLength, " &
                           "c.precision AS NumericPrecision, c.scale AS NumericScale, " &
                           "CASE WHEN TYPE_NAME(c.system_type_id) IN ('datetime2', 'datetimeoffset', 'time') THEN c.scale ELSE 0 END AS DatetimePrecision, " &
                           "c.is_identity AS IsIdentity, c.collation_name AS CollationName " &
                           "FROM sys.columns c JOIN sys.objects o ON o.object_id = c.object_id AND o.type IN ('U', 'V') " &
                           "JOIN sys.schemas s ON s.schema_id = o.schema_id LEFT JOIN sys.default_constraints dc ON dc.object_id = c.default_object_id"
                Case "ansicolumns"
                    ' IsPk is 1 when a PRIMARY KEY constraint of the same schema and table lists
                    ' the column in KEY_COLUMN_USAGE. IS_NULLABLE is turned from 'YES' or 'NO'
                    ' into 1 or 0.
                    Return "SELECT c.TABLE_CATALOG AS DatabaseName, c.TABLE_SCHEMA AS SchemaName, c.TABLE_NAME AS TableName, c.COLUMN_NAME AS ColumnName, " &
                           "CASE WHEN EXISTS (SELECT 1 FROM INFORMATION_SCHEMA.TABLE_CONSTRAINTS tc JOIN INFORMATION_SCHEMA.KEY_COLUMN_USAGE k " &
                           "ON k.CONSTRAINT_SCHEMA = tc.CONSTRAINT_SCHEMA AND k.CONSTRAINT_NAME = tc.CONSTRAINT_NAME AND k.TABLE_NAME = tc.TABLE_NAME " &
                           "WHERE tc.CONSTRAINT_TYPE = 'PRIMARY KEY' AND k.TABLE_SCHEMA = c.TABLE_SCHEMA AND k.TABLE_NAME = c.TABLE_NAME " &
                           "AND k.COLUMN_NAME = c.COLUMN_NAME) THEN 1 ELSE 0 END AS IsPk, " &
                           "c.ORDINAL_POSITION AS Position, c.COLUMN_DEFAULT AS ColumnDefault, " &
                           "CASE WHEN c.IS_NULLABLE = 'YES' THEN 1 ELSE 0 END AS IsNullable, c.DATA_TYPE AS DataType, " &
                           "CASE WHEN c.CHARACTER_MAXIMUM_LENGTH > 2147483647 THEN -1 ELSE c.CHARACTER_MAXIMUM_LENGTH END AS MaxLength, " &
                           "c.NUMERIC_PRECISION AS NumericPrecision, c.NUMERIC_SCALE AS NumericScale, c.DATETIME_PRECISION AS DatetimePrecision, " &
                           "c.COLLATION_NAME AS CollationName " &
                           "FROM INFORMATION_SCHEMA.COLUMNS c"
                Case "constraints"
                    ' Sin las comprobaciones que PostgreSQL hace de las columnas NOT NULL, que escribe IS NOT NULL en mayúsculas (REPLACE
                    ' distingue mayúsculas también en MariaDB, que escribe en minúsculas las de un usuario, aunque se llamen ..._not_null).
                    Return "SELECT tc.CONSTRAINT_CATALOG AS DatabaseName, tc.CONSTRAINT_SCHEMA AS SchemaName, tc.CONSTRAINT_NAME AS ConstraintName, " &
                           "tc.TABLE_SCHEMA AS TableSchemaName, tc.TABLE_NAME AS TableName, tc.CONSTRAINT_TYPE AS ConstraintType, " &
                           "'NO' AS IsDeferrable, 'NO' AS InitiallyDeferred, " &
                           "(SELECT COUNT(*) FROM INFORMATION_SCHEMA.KEY_COLUMN_USAGE k WHERE k.CONSTRAINT_SCHEMA = tc.CONSTRAINT_SCHEMA " &
                           "AND k.CONSTRAINT_NAME = tc.CONSTRAINT_NAME AND k.TABLE_NAME = tc.TABLE_NAME) AS ColumnCount, " &
                           "(SELECT MIN(k.COLUMN_NAME) FROM INFORMATION_SCHEMA.KEY_COLUMN_USAGE k WHERE k.CONSTRAINT_SCHEMA = tc.CONSTRAINT_SCHEMA " &
                           "AND k.CONSTRAINT_NAME = tc.CONSTRAINT_NAME AND k.TABLE_NAME = tc.TABLE_NAME) AS ColumnName " &
                           "FROM INFORMATION_SCHEMA.TABLE_CONSTRAINTS tc WHERE NOT EXISTS (SELECT 1 FROM INFORMATION_SCHEMA.CHECK_CONSTRAINTS ck " &
                           "WHERE ck.CONSTRAINT_SCHEMA = tc.CONSTRAINT_SCHEMA AND ck.CONSTRAINT_NAME = tc.CONSTRAINT_NAME " &
                           "AND ck.CONSTRAINT_NAME LIKE '%_not_null' AND ck.CHECK_CLAUSE LIKE '% IS NOT NULL' " &
                           "AND REPLACE(ck.CHECK_CLAUSE, ' IS NOT NULL', '') <> ck.CHECK_CLAUSE)"
                Case "constraintscolumns"
                    Return "SELECT k.CONSTRAINT_CATALOG AS DatabaseName, k.CONSTRAINT_SCHEMA AS SchemaName, k.CONSTRAINT_NAME AS ConstraintName, " &
                           "k.TABLE_SCHEMA AS TableSchemaName, k.TABLE_NAME AS TableName, k.COLUMN_NAME AS ColumnName, k.ORDINAL_POSITION AS Position " &
                           "FROM INFORMATION_SCHEMA.KEY_COLUMN_USAGE k"
                Case "foreignkeys"
                    ' REPLACE turns the catalog's action names into the wording INFORMATION_SCHEMA
                    ' uses, as "ansiforeignkeys" does: NO_ACTION becomes NO ACTION and SET_NULL
                    ' becomes SET NULL.
                    Return "SELECT SCHEMA_NAME(fk.schema_id) AS SchemaName, fk.name AS ForeignKeyName, " &
                           "REPLACE(fk.update_referential_action_desc, '_', ' ') AS UpdateRule, REPLACE(fk.delete_referential_action_desc, '_', ' ') AS DeleteRule, " &
                           "SCHEMA_NAME(t.schema_id) AS TableSchemaName, t.name AS TableName, c.name AS ColumnName, fkc.constraint_column_id AS OrdinalPosition, " &
                           "c.is_nullable AS IsNullable, TYPE_NAME(c.user_type_id) AS DataType, ki.name AS ReferencedPrimaryKeyName, " &
                           "SCHEMA_NAME(rt.schema_id) AS ReferencedSchemaName, rt.name AS ReferencedTableName, rc.name AS ReferencedColumnName, " &
                           "fkc.constraint_column_id AS ReferencedOrdinalPosition, fk.is_disabled AS IsDisabled " &
                           "FROM sys.foreign_keys fk JOIN sys.foreign_key_columns fkc ON fkc.constraint_object_id = fk.object_id " &
                           "JOIN sys.tables t ON t.object_id = fk.parent_object_id " &
                           "JOIN sys.columns c ON c.object_id = fkc.parent_object_id AND c.column_id = fkc.parent_column_id " &
                           "JOIN sys.tables rt ON rt.object_id = fk.referenced_object_id " &
                           "JOIN sys.columns rc ON rc.object_id = fkc.referenced_object_id AND rc.column_id = fkc.referenced_column_id " &
                           "LEFT JOIN sys.indexes ki ON ki.object_id = fk.referenced_object_id AND ki.index_id = fk.key_index_id"
                Case "ansiforeignkeys"
                    ' Each referencing column is paired with the referenced column whose
                    ' ORDINAL_POSITION equals its POSITION_IN_UNIQUE_CONSTRAINT. IsDisabled is
                    ' always 0, since INFORMATION_SCHEMA has no such state.
                    Return "SELECT rc.CONSTRAINT_SCHEMA AS SchemaName, rc.CONSTRAINT_NAME AS ForeignKeyName, rc.UPDATE_RULE AS UpdateRule, " &
                           "rc.DELETE_RULE AS DeleteRule, k.TABLE_SCHEMA AS TableSchemaName, k.TABLE_NAME AS TableName, k.COLUMN_NAME AS ColumnName, " &
                           "k.ORDINAL_POSITION AS OrdinalPosition, CASE WHEN c.IS_NULLABLE = 'YES' THEN 1 ELSE 0 END AS IsNullable, c.DATA_TYPE AS DataType, " &
                           "rc.UNIQUE_CONSTRAINT_NAME AS ReferencedPrimaryKeyName, rk.TABLE_SCHEMA AS ReferencedSchemaName, " &
                           "rk.TABLE_NAME AS ReferencedTableName, rk.COLUMN_NAME AS ReferencedColumnName, " &
                           "rk.ORDINAL_POSITION AS ReferencedOrdinalPosition, 0 AS IsDisabled " &
                           "FROM INFORMATION_SCHEMA.REFERENTIAL_CONSTRAINTS rc " &
                           "JOIN INFORMATION_SCHEMA.KEY_COLUMN_USAGE k ON k.CONSTRAINT_SCHEMA = rc.CONSTRAINT_SCHEMA AND k.CONSTRAINT_NAME = rc.CONSTRAINT_NAME " &
                           "JOIN INFORMATION_SCHEMA.KEY_COLUMN_USAGE rk ON rk.CONSTRAINT_SCHEMA = rc.UNIQUE_CONSTRAINT_SCHEMA " &
                           "AND rk.CONSTRAINT_NAME = rc.UNIQUE_CONSTRAINT_NAME AND rk.ORDINAL_POSITION = k.POSITION_IN_UNIQUE_CONSTRAINT " &
                           "JOIN INFORMATION_SCHEMA.COLUMNS c ON c.TABLE_SCHEMA = k.TABLE_SCHEMA AND c.TABLE_NAME = k.TABLE_NAME AND c.COLUMN_NAME = k.COLUMN_NAME"
                Case "indexes"
                    ' i.type > 0 leaves out heaps. There is one row per column of the index,
                    ' included columns as well, while ColumnsCount counts only key columns: two
                    ' key columns and one included column give 3 rows with ColumnsCount 2.
                    Return "SELECT SCHEMA_NAME(o.schema_id) AS SchemaName, o.name AS TableName, i.name AS IndexName, " &
                           "CASE WHEN i.type = 1 THEN 'CLUSTERED' ELSE 'NONCLUSTERED' END AS IsClustered, " &
                           "CASE WHEN i.is_unique = 1 THEN 'UNIQUE' ELSE '' END AS IsUnique, i.is_primary_key AS IsPrimaryKey, i.is_disabled AS IsDisabled, " &
                           "(SELECT COUNT(*) FROM sys.index_columns x WHERE x.object_id = i.object_id AND x.index_id = i.index_id AND x.is_included_column = 0) AS ColumnsCount, " &
                           "c.name AS ColumnName, kc.name AS ConstraintName " &
                           "FROM sys.indexes i JOIN sys.objects o ON o.object_id = i.object_id AND o.type IN ('U', 'V') " &
                           "JOIN sys.index_columns ic ON ic.object_id = i.object_id AND ic.index_id = i.index_id " &
                           "JOIN sys.columns c ON c.object_id = ic.object_id AND c.column_id = ic.column_id " &
                           "LEFT JOIN sys.key_constraints kc ON kc.parent_object_id = i.object_id AND kc.unique_index_id = i.index_id " &
                           "WHERE i.type > 0"
                Case "routines"
                    ' The columns come straight from INFORMATION_SCHEMA.ROUTINES, renamed to the
                    ' Routines aliases.
                    Return "SELECT r.ROUTINE_CATALOG AS DatabaseName, r.ROUTINE_SCHEMA AS SchemaName, r.ROUTINE_NAME AS RoutineName, " &
                           "r.ROUTINE_TYPE AS RoutineType, r.ROUTINE_DEFINITION AS RoutineDefinition, r.LAST_ALTERED AS LastAltered, " &
                           "r.SPECIFIC_NAME AS SpecificName FROM INFORMATION_SCHEMA.ROUTINES r"
                Case "routineparameters"
                    ' PARAMETERS is joined to ROUTINES by specific schema and name to take
                    ' ROUTINE_NAME. Lengths above the Int32 range become -1, as in "ansicolumns".
                    Return "SELECT p.SPECIFIC_CATALOG AS DatabaseName, p.SPECIFIC_SCHEMA AS SchemaName, r.ROUTINE_NAME AS RoutineName, " &
                           "p.ORDINAL_POSITION AS Position, p.PARAMETER_MODE AS ParameterMode, p.PARAMETER_NAME AS ParameterName, p.DATA_TYPE AS DataType, " &
                           "CASE WHEN p.CHARACTER_MAXIMUM_LENGTH > 2147483647 THEN -1 ELSE p.CHARACTER_MAXIMUM_LENGTH END AS MaxLength, " &
                           "p.NUMERIC_PRECISION AS NumericPrecision, p.NUMERIC_SCALE AS NumericScale, p.DATETIME_PRECISION AS DatetimePrecision, " &
                           "p.SPECIFIC_NAME AS SpecificName FROM INFORMATION_SCHEMA.PARAMETERS p JOIN INFORMATION_SCHEMA.ROUTINES r " &
                           "ON r.SPECIFIC_SCHEMA = p.SPECIFIC_SCHEMA AND r.SPECIFIC_NAME = p.SPECIFIC_NAME"
                Case "logtable"
                    ' The log table is the one whose columns carry the extended property Crono$Audit,
                    ' its value naming the role of each column (Id, ParentId, RootId...).
                    Dim roles = {"Id", "ParentId", "RootId", "StartDate", "EndDate", "Description", "RowsCount", "MessageError", "User", "Spid"}
                    Return "SELECT s.name AS SchemaName, t.name AS TableName, " &
                           String.Join(", ", roles.Select(Function(r) $"MAX(CASE WHEN CAST(ep.value AS nvarchar(128)) = '{r}' THEN c.name END) AS Audit{r}Column")) & " " &
                           "FROM sys.extended_properties ep JOIN sys.tables t ON t.object_id = ep.major_id " &
                           "JOIN sys.schemas s ON s.schema_id = t.schema_id " &
                           "JOIN sys.columns c ON c.object_id = ep.major_id AND c.column_id = ep.minor_id " &
                           "WHERE ep.class = 1 AND ep.name = 'Crono$Audit' GROUP BY s.name, t.name"
                Case Else
                    ' This is reached by a name that Contains accepts but that has no case above.
                    Return Nothing
            End Select
        End Function

        ''' <summary>
        ''' Nombres de todas las vistas, con su prefijo: Crono$Tables...
        ''' </summary>
        Public Shared ReadOnly Property Names As IEnumerable(Of String)
            Get
                ' The list is built again on each read, from the member names of CronoViewName
                ' plus the two Ansi names that only Definition knows.
                Return [Enum].GetNames(GetType(CronoViewName)).Select(Function(n) Prefix & n).
                    Concat({Prefix & "AnsiColumns", Prefix & "AnsiForeignKeys"})
            End Get
        End Property

        ''' <summary>
        ''' Si el identificador (con o sin corchetes ni esquema) es una de las vistas.
        ''' </summary>
        Public Shared Function Contains(identifier As String) As Boolean
            ' A Nothing or empty identifier is not a view.
            If String.IsNullOrEmpty(identifier) Then Return False
            ' The schema and any brackets or double quotes are dropped as in Definition, so
            ' "dbo.[Crono$Columns]" and "\"crono$columns\"" both match Crono$Columns, since the
            ' comparison ignores case.
            Dim name = identifier.Split("."c).Last().Trim("["c, "]"c, """"c)
            Return Names.Any(Function(n) String.Equals(n, name, StringComparison.OrdinalIgnoreCase))
        End Function

    End Class

End Namespace
