Imports System.Reflection
Imports System.Runtime.CompilerServices
Imports Sydadex.Sql

''' <summary>
''' Columns, keys and sentences of the entities (see DB).
''' </summary>
Public Module ExtensionesDeEntity

#Region " Types and properties "

    ''' <summary>
    ''' A class or interface marked as an entity with TableNameAttribute.
    ''' </summary>
    <Extension>
    Public Function IsEntityType(type As Type) As Boolean
        If type Is Nothing OrElse type.IsEnum OrElse type Is GetType(String) OrElse type.IsValueType Then Return False
        Return DB.EntityTypeOf(type) IsNot Nothing
    End Function

    <Extension>
    Public Function IsEntityType(prop As PropertyInfo) As Boolean
        Return prop.PropertyType.IsEntityType
    End Function

    ''' <summary>
    ''' An enumeration whose values are kept in a table of their own.
    ''' </summary>
    <Extension>
    Public Function IsEnumEntityType(type As Type) As Boolean
        Return type IsNot Nothing AndAlso type.IsEnum AndAlso type.IsDefined(GetType(TableNameAttribute), False)
    End Function

    ''' <summary>
    ''' Types kept in a column as they are; any other value is stored serialized as text.
    ''' </summary>
    <Extension>
    Public Function IsNormalDatabaseType(type As Type) As Boolean
        Dim t = If(Nullable.GetUnderlyingType(type), type)
        Return t.IsPrimitive OrElse t.IsEnum OrElse
            {GetType(String), GetType(Date), GetType(DateTimeOffset), GetType(TimeSpan), GetType(Decimal), GetType(Guid), GetType(Byte())}.Contains(t)
    End Function

    ''' <summary>
    ''' Value given by DefaultValueAttribute, or the default of the property type.
    ''' </summary>
    <Extension>
    Public Function DefaultValue(prop As PropertyInfo) As Object
        Dim att = prop.GetCustomAttribute(Of DefaultValueAttribute)(True)
        If att IsNot Nothing Then Return att.Value
        If prop.PropertyType.IsValueType AndAlso Nullable.GetUnderlyingType(prop.PropertyType) Is Nothing Then
            Return Activator.CreateInstance(prop.PropertyType)
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Columns that hold the key of the entity in an entity property: the property name, followed
    ''' by the key column name when the key has several columns.
    ''' </summary>
    <Extension>
    Public Function ForeignKeyColumns(prop As PropertyInfo) As IEnumerable(Of String)
        Dim keys = DB.PrimaryKeyColumnsOf(prop.PropertyType).ToList()
        If keys.Count = 1 Then Return {prop.Name}
        Return keys.Select(Function(k) $"{prop.Name}_{k}").ToList()
    End Function

    ''' <summary>
    ''' Rows of the declaring entity that point, through this property, to any of the entities.
    ''' </summary>
    <Extension>
    Public Function ForeignKeyFilter(prop As PropertyInfo, entities As IEnumerable(Of Entity)) As String
        Dim columns = prop.ForeignKeyColumns.ToList()
        Dim filters = entities.Where(Function(e) e IsNot Nothing).
            Select(Function(e) columns.JoinAND(e.PrimaryKeyValues())).
            Distinct().ToList()
        If filters.Count = 0 Then Return "1=0"
        If filters.Count = 1 Then Return filters(0)
        Return String.Join(" OR ", filters.Select(Function(f) $"({f})"))
    End Function

    <Extension>
    Public Function ForeignKeyFilter(prop As PropertyInfo, entity As Entity) As String
        Return prop.ForeignKeyFilter({entity})
    End Function

    ''' <summary>
    ''' Pairs names and values by position: [a]=1 AND [b]='x'; a null value gives IS NULL.
    ''' </summary>
    <Extension>
    Public Function JoinAND(names As IEnumerable(Of String), values As IEnumerable(Of Object)) As String
        Return String.Join(" AND ", names.Zip(values, Function(n, v)
                                                          Dim column = $"[{n.Replace("]", "]]")}]"
                                                          If v Is Nothing OrElse TypeOf v Is DBNull Then Return column & " IS NULL"
                                                          Return $"{column}={SydadexSerialize(v)}"
                                                      End Function))
    End Function

#End Region

#Region " Entity values and sentences "

    ''' <summary>
    ''' Column values of the entity: entity properties give the key values of the entity they hold,
    ''' values of other types than the normal ones go serialized.
    ''' </summary>
    <Extension>
    Public Function ColumnValues(entity As Entity) As List(Of KeyValuePair(Of String, Object))
        Dim result As New List(Of KeyValuePair(Of String, Object))
        For Each p In DB.ColumnPropertiesOf(entity.GetType())
            Dim value = p.GetValue(entity)
            If p.IsEntityType Then
                Dim columns = p.ForeignKeyColumns.ToList()
                Dim keyValues = If(value Is Nothing, columns.Select(Function(c) CObj(Nothing)).ToList(), DirectCast(value, Entity).PrimaryKeyValues().ToList())
                For i = 0 To columns.Count - 1
                    result.Add(New KeyValuePair(Of String, Object)(columns(i), If(i < keyValues.Count, keyValues(i), Nothing)))
                Next
            ElseIf value IsNot Nothing AndAlso Not p.PropertyType.IsNormalDatabaseType Then
                result.Add(New KeyValuePair(Of String, Object)(DB.ColumnNameOf(p), SydadexSerialize(value)))
            Else
                result.Add(New KeyValuePair(Of String, Object)(DB.ColumnNameOf(p), value))
            End If
        Next
        Return result
    End Function

    ''' <summary>
    ''' Key values in the order of EntityType.PrimaryKeyColumns.
    ''' </summary>
    <Extension>
    Public Function PrimaryKeyValues(entity As Entity) As IEnumerable(Of Object)
        Dim values = entity.ColumnValues()
        Return DB.PrimaryKeyColumnsOf(entity.GetType()).
            Select(Function(c) values.FirstOrDefault(Function(kv) kv.Key = c).Value).ToList()
    End Function

    <Extension>
    Public Function InsertSentence(entity As Entity) As String
        Dim identity = DB.AutoincrementPropertyOf(entity.GetType())
        Dim builder As New InsertBuilder(DB.TableNameOf(entity.GetType()).ToIdentifier)
        For Each kv In entity.ColumnValues()
            If identity IsNot Nothing AndAlso kv.Key = DB.ColumnNameOf(identity) Then Continue For
            builder.AddColumn(kv.Key, kv.Value)
        Next
        Return builder.SydadexSql
    End Function

    <Extension>
    Public Function UpdateSentence(entity As Entity) As String
        Dim keys = DB.PrimaryKeyColumnsOf(entity.GetType()).ToList()
        Dim builder As New UpdateBuilder(DB.TableNameOf(entity.GetType()).ToIdentifier)
        For Each kv In entity.ColumnValues()
            If keys.Contains(kv.Key) Then
                builder.AddKeyColumn(kv.Key, kv.Value)
            Else
                builder.AddColumn(kv.Key, kv.Value)
            End If
        Next
        Return builder.SydadexSql
    End Function

    <Extension>
    Public Function DeleteSentence(entity As Entity) As String
        Dim builder As New DeleteBuilder(DB.TableNameOf(entity.GetType()).ToIdentifier)
        builder.AddWhere(DB.PrimaryKeyColumnsOf(entity.GetType()).JoinAND(entity.PrimaryKeyValues()))
        Return builder.SydadexSql
    End Function

    <Extension>
    Public Function SelectSentence(entity As Entity) As String
        Return DB.SelectRowsOf(entity.GetType(), DB.PrimaryKeyColumnsOf(entity.GetType()).JoinAND(entity.PrimaryKeyValues()))
    End Function

#End Region

End Module
