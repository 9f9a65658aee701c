Imports System.Reflection
Imports System.Runtime.CompilerServices
Imports System.Text
Imports Sydadex.Sql

''' <summary>
''' SQL of the entities of a Database: the interface marked with TableNameAttribute gives the table
''' name and its properties the columns. Without PrimaryKeyAttribute the first property is the key,
''' and a single integer key is an identity column. A property whose type is another entity is
''' stored as foreign key columns named after the property; an enumeration marked with
''' TableNameAttribute gets its own table of values (Id, Name).
''' </summary>
Public Module DB

    Private Const EnumIdColumn As String = "Id"
    Private Const EnumNameColumn As String = "Name"

    ''' <summary>
    ''' The type that carries TableNameAttribute: the type itself or one of its interfaces.
    ''' Nothing when the type is no entity.
    ''' </summary>
    <Extension>
    Public Function EntityTypeOf(type As Type) As Type
        If type Is Nothing Then Return Nothing
        If type.IsDefined(GetType(TableNameAttribute), False) Then Return type
        Return type.GetInterfaces().FirstOrDefault(Function(i) i.IsDefined(GetType(TableNameAttribute), False))
    End Function

    Private Function TableAttribute(type As Type) As TableNameAttribute
        Dim et = EntityTypeOf(type)
        If et Is Nothing Then Throw New SydadexException($"{type?.Name}: {GetType(TableNameAttribute).Name}")
        Return et.GetCustomAttribute(Of TableNameAttribute)(False)
    End Function

    ''' <summary>
    ''' Table name with every part in brackets: [log].[Deploys].
    ''' </summary>
    Public Function TableNameOf(type As Type) As String
        Return QuoteName(TableAttribute(type).Name)
    End Function

    Private Function QuoteName(name As String) As String
        Return String.Join(".", name.Split("."c).Select(Function(part) Quote(part.Trim("["c, "]"c))))
    End Function

    Private Function Quote(name As String) As String
        Return $"[{name.Replace("]", "]]")}]"
    End Function

    ''' <summary>
    ''' Column that holds a property: the property name.
    ''' </summary>
    Public Function ColumnNameOf(prop As PropertyInfo) As String
        Return prop.Name
    End Function

    ''' <summary>
    ''' Column properties in declaration order.
    ''' </summary>
    Friend Function ColumnPropertiesOf(type As Type) As List(Of PropertyInfo)
        Return EntityTypeOf(type).GetProperties().
            Where(Function(p) p.GetIndexParameters().Length = 0 AndAlso Not p.IsDefined(GetType(DbIgnoreAttribute), True)).
            OrderBy(Function(p) p.MetadataToken).ToList()
    End Function

    Friend Function PrimaryKeyPropertiesOf(type As Type) As List(Of PropertyInfo)
        Dim props = ColumnPropertiesOf(type)
        Dim keys = props.Where(Function(p) p.IsDefined(GetType(PrimaryKeyAttribute), True)).ToList()
        If keys.Count = 0 AndAlso props.Count > 0 Then keys.Add(props(0))
        Return keys
    End Function

    ''' <summary>
    ''' Key column names; a key property that is an entity gives its foreign key columns.
    ''' </summary>
    Public Function PrimaryKeyColumnsOf(type As Type) As IEnumerable(Of String)
        If type.IsEnumEntityType Then Return {EnumIdColumn}
        Return PrimaryKeyPropertiesOf(type).SelectMany(Function(p) If(p.IsEntityType, p.ForeignKeyColumns, {ColumnNameOf(p)})).ToList()
    End Function

    ''' <summary>
    ''' The identity property: a single key of an integer type. Nothing otherwise.
    ''' </summary>
    Public Function AutoincrementPropertyOf(type As Type) As PropertyInfo
        Dim keys = PrimaryKeyPropertiesOf(type)
        If keys.Count <> 1 Then Return Nothing
        Dim t = keys(0).PropertyType
        If t Is GetType(Integer) OrElse t Is GetType(Long) OrElse t Is GetType(Short) Then Return keys(0)
        Return Nothing
    End Function

    ''' <summary>
    ''' SQL Server type of a column property.
    ''' </summary>
    Friend Function SqlTypeOf(prop As PropertyInfo, isKey As Boolean) As String
        Dim t = If(Nullable.GetUnderlyingType(prop.PropertyType), prop.PropertyType)
        If t.IsEnum Then Return "int"
        Select Case t
            Case GetType(String) : Return If(isKey, "nvarchar(450)", "nvarchar(max)")
            Case GetType(Integer) : Return "int"
            Case GetType(Long) : Return "bigint"
            Case GetType(Short) : Return "smallint"
            Case GetType(Byte) : Return "tinyint"
            Case GetType(Boolean) : Return "bit"
            Case GetType(Date) : Return "datetime2"
            Case GetType(DateTimeOffset) : Return "datetimeoffset"
            Case GetType(TimeSpan) : Return "time"
            Case GetType(Decimal) : Return "decimal(18,4)"
            Case GetType(Double) : Return "float"
            Case GetType(Single) : Return "real"
            Case GetType(Guid) : Return "uniqueidentifier"
            Case GetType(Byte()) : Return "varbinary(max)"
            Case Else : Return "nvarchar(max)"
        End Select
    End Function

    Private Function IsNullableColumn(prop As PropertyInfo) As Boolean
        Dim t = prop.PropertyType
        Return Not t.IsValueType OrElse Nullable.GetUnderlyingType(t) IsNot Nothing
    End Function

    ''' <summary>
    ''' Column definitions of the table: name, type and nullability, the identity included.
    ''' </summary>
    Private Iterator Function ColumnDefinitionsOf(type As Type) As IEnumerable(Of KeyValuePair(Of String, String))
        If type.IsEnumEntityType Then
            Yield New KeyValuePair(Of String, String)(EnumIdColumn, "int NOT NULL")
            Yield New KeyValuePair(Of String, String)(EnumNameColumn, "nvarchar(200) NOT NULL")
            Return
        End If
        Dim keys = PrimaryKeyPropertiesOf(type)
        Dim identity = AutoincrementPropertyOf(type)
        For Each p In ColumnPropertiesOf(type)
            Dim isKey = keys.Contains(p)
            If p.IsEntityType Then
                ' The foreign key columns take the types of the key columns they point to.
                Dim referencedTypes As New List(Of String)
                For Each rp In PrimaryKeyPropertiesOf(p.PropertyType)
                    If rp.IsEntityType Then
                        referencedTypes.AddRange(rp.ForeignKeyColumns.Select(Function(c) "int"))
                    Else
                        referencedTypes.Add(SqlTypeOf(rp, True))
                    End If
                Next
                Dim fkColumns = p.ForeignKeyColumns.ToList()
                For i = 0 To fkColumns.Count - 1
                    Dim sqlType = If(i < referencedTypes.Count, referencedTypes(i), "int")
                    Yield New KeyValuePair(Of String, String)(fkColumns(i), sqlType & If(isKey, " NOT NULL", " NULL"))
                Next
            ElseIf p Is identity Then
                Yield New KeyValuePair(Of String, String)(ColumnNameOf(p), SqlTypeOf(p, True) & " IDENTITY(1,1) NOT NULL")
            Else
                Yield New KeyValuePair(Of String, String)(ColumnNameOf(p), SqlTypeOf(p, isKey) & If(isKey OrElse Not IsNullableColumn(p), " NOT NULL", " NULL"))
            End If
        Next
    End Function

    ''' <summary>
    ''' Creates the table when it does not exist (and its schema), and adds the columns it lacks.
    ''' </summary>
    Public Function CreateOrAlterTableOf(type As Type) As String
        Dim table = TableNameOf(type)
        Dim tableLiteral = table.Replace("'", "''")
        Dim parts = table.Split("."c)
        Dim columns = ColumnDefinitionsOf(type).ToList()
        Dim pkName = Quote("PK_" & TableAttribute(type).Name.Replace(".", "_"))
        Dim sb As New StringBuilder
        If parts.Length > 1 Then
            Dim schemaName = parts(0).Trim("["c, "]"c).Replace("'", "''")
            sb.AppendLine($"IF SCHEMA_ID(N'{schemaName}') IS NULL EXEC(N'CREATE SCHEMA {parts(0).Replace("'", "''")}');")
        End If
        sb.AppendLine($"IF OBJECT_ID(N'{tableLiteral}', N'U') IS NULL")
        sb.AppendLine($"CREATE TABLE {table} (")
        For Each c In columns
            sb.AppendLine($"{vbTab}{Quote(c.Key)} {c.Value},")
        Next
        sb.AppendLine($"{vbTab}CONSTRAINT {pkName} PRIMARY KEY ({String.Join(", ", PrimaryKeyColumnsOf(type).Select(AddressOf Quote))})")
        sb.AppendLine(");")
        For Each c In columns
            ' An added column cannot be NOT NULL on a table with rows, so it is added as NULL.
            Dim definition = c.Value.Replace(" NOT NULL", " NULL").Replace(" IDENTITY(1,1)", "")
            sb.AppendLine($"IF COL_LENGTH(N'{tableLiteral}', N'{c.Key.Replace("'", "''")}') IS NULL ALTER TABLE {table} ADD {Quote(c.Key)} {definition};")
        Next
        Return sb.ToString()
    End Function

    ''' <summary>
    ''' Inserts the values of the enumeration that the table lacks.
    ''' </summary>
    Public Function InitializeEnumerationTableOf(type As Type) As String
        Dim table = TableNameOf(type)
        Dim sb As New StringBuilder
        For Each value In [Enum].GetValues(type)
            Dim id = Convert.ToInt32(value)
            Dim name = [Enum].GetName(type, value).Replace("'", "''")
            sb.AppendLine($"IF NOT EXISTS (SELECT 1 FROM {table} WHERE {Quote(EnumIdColumn)} = {id}) INSERT INTO {table} ({Quote(EnumIdColumn)}, {Quote(EnumNameColumn)}) VALUES ({id}, N'{name}');")
        Next
        Return sb.ToString()
    End Function

    ''' <summary>
    ''' Foreign key from the columns of an entity property to the key of the entity it holds.
    ''' </summary>
    Public Function AddForeignKey(prop As PropertyInfo) As String
        Dim table = TableNameOf(prop.DeclaringType)
        Dim referenced = TableNameOf(prop.PropertyType)
        Dim fkName = "FK_" & TableAttribute(prop.DeclaringType).Name.Replace(".", "_") & "_" & prop.Name
        Dim columns = String.Join(", ", prop.ForeignKeyColumns.Select(AddressOf Quote))
        Dim keys = String.Join(", ", PrimaryKeyColumnsOf(prop.PropertyType).Select(AddressOf Quote))
        Return $"IF OBJECT_ID(N'{fkName.Replace("'", "''")}', N'F') IS NULL " &
               $"ALTER TABLE {table} ADD CONSTRAINT {Quote(fkName)} FOREIGN KEY ({columns}) REFERENCES {referenced} ({keys});"
    End Function

    ''' <summary>
    ''' WHERE text of a filter: a condition as text, or an entity whose non-null column values
    ''' must all match.
    ''' </summary>
    Private Function FilterSql(filter As Object) As String
        If filter Is Nothing Then Return Nothing
        If TypeOf filter Is String Then Return If(String.IsNullOrWhiteSpace(CStr(filter)), Nothing, CStr(filter))
        If TypeOf filter Is Entity Then
            Dim values = DirectCast(filter, Entity).ColumnValues().Where(Function(kv) kv.Value IsNot Nothing AndAlso Not TypeOf kv.Value Is DBNull).ToList()
            If values.Count = 0 Then Return Nothing
            Return values.Select(Function(kv) kv.Key).JoinAND(values.Select(Function(kv) kv.Value))
        End If
        Return filter.ToString()
    End Function

    Public Function SelectRowsOf(type As Type, Optional filter As Object = Nothing) As String
        Dim where = FilterSql(filter)
        Return $"SELECT * FROM {TableNameOf(type)}" & If(where Is Nothing, "", $" WHERE {where}")
    End Function

    Public Function SelectCountOf(type As Type, Optional filter As Object = Nothing) As String
        Dim where = FilterSql(filter)
        Return $"SELECT COUNT(*) FROM {TableNameOf(type)}" & If(where Is Nothing, "", $" WHERE {where}")
    End Function

    Public Function SelectCount(Of T)(Optional filter As Object = Nothing) As String
        Return SelectCountOf(GetType(T), filter)
    End Function

End Module
