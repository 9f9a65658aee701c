' Abstract base for a data-access technology that hands out provider-specific connections,
' commands, adapters and parameters, plus shared helpers. Create finds the concrete subclass for a
' DataProviders value, caches that Type in a shared concurrent dictionary, and builds a new
' instance on every call. SqlType reads one row of a column schema table and turns it into SQL
' type text, for both reader-style and dataset-style schema rows.
Imports System.Collections.Concurrent
Imports System.Data.Common
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Data
Imports System.Runtime.CompilerServices
Imports System.Text

Public MustInherit Class Tecnologia

    Public Const DataTableDefaultName = "result"
    Public Const TableSchemaExtendedPropertyName = "TableSchema"
    Public Const SchemaColumnName = "ColumnName"
    Private Const SchemaDataTypeName = "DataTypeName"
    Private Const SchemaProviderType = "ProviderType"
    Private Const SchemaColumnSize = "ColumnSize"
    Private Const SchemaNumericPrecision = "NumericPrecision"
    Private Const SchemaNumericScale = "NumericScale"

    Public MustOverride Function NewConnection(log As StringBuilder) As DbConnection
    Public MustOverride Function NewConnection() As DbConnection
    Public MustOverride Function NewCommand() As DbCommand
    Public MustOverride Function NewDataAdapter() As DbDataAdapter
    Public MustOverride Function NewDbParameter() As DbParameter

    ''' <summary>
    ''' Shared by all callers and threads. A provider with no matching subclass is cached as
    ''' Nothing, so the type search is not repeated and Create keeps throwing for it.
    ''' </summary>
    Private Shared Dic As New ConcurrentDictionary(Of DataProviders, Type)

    ''' <summary>
    ''' Only the Type is cached, never the instance. Under contention the lookup lambda may run more
    ''' than once, as with any ConcurrentDictionary.GetOrAdd, but only one result is kept.
    ''' </summary>
    Public Shared Function Create(provider As DataProviders) As Tecnologia
        Dim t = Dic.GetOrAdd(provider, Function()
                                           Return GetType(Tecnologia).ConcreteTypeWithMark(provider)
                                       End Function)
        If t Is Nothing Then Throw New NotImplementedException
        Return t.InvokeConstructor
    End Function

    ''' <summary>
    ''' Only a DatasourceSqlServer is cloned with its default database set to Nothing; any other
    ''' source is returned as the same object.
    ''' </summary>
    Public Shared Function CloneWithoutDefaultDatabase(ds As IDataSource) As IDataSource
        If TypeOf ds Is DatasourceSqlServer Then Return ds.CloneWithDefaultDatabase(Nothing)
        Return ds
    End Function

    Public Shared Function SqlType(esquemaRow As DataRow) As String
        ' Turns DBNull into 0, so a missing size, precision or scale becomes 0 rather than failing
        ' the Integer conversion.
        Dim ObjectoATypeProvider = Function(obj As Object)
                                       If obj Is DBNull.Value Then Return 0
                                       Return obj
                                   End Function

        Dim isNullable As Boolean = If(esquemaRow.IsNull("AllowDBNull"), False, CBool(esquemaRow("AllowDBNull")))
        Dim typeName As String
        Dim SqlDbType As SqlDbType
        ' Reader schema tables carry DataTypeName and ProviderType, which are read directly.
        ' Otherwise the row is treated as a DataSet schema and the name comes from the .NET type's
        ' SqlDbType; for example SqlDbType.Int gives "Int", which is lowercased to "int".
        If esquemaRow.Table.ColumnNames.Contains(SchemaDataTypeName) Then
            ' DataReader
            typeName = esquemaRow(SchemaDataTypeName)
            SqlDbType = esquemaRow(SchemaProviderType)
        Else
            ' Dataset
            SqlDbType = TryCast(esquemaRow("DataType"), Type).SqlDbType
            typeName = SqlDbType.ToString.Split(".").Last.ToLowerInvariant
        End If
        If typeName Is Nothing Then typeName = "unkonwnType"

        Dim columnSize As Integer = ObjectoATypeProvider(esquemaRow(SchemaColumnSize))
        Dim numericPrecision As Integer = ObjectoATypeProvider(esquemaRow(SchemaNumericPrecision))
        Dim numericScale As Integer = ObjectoATypeProvider(esquemaRow(SchemaNumericScale))

        Return ExtensionesDeString.FullSqlType(typeName, SqlDbType, columnSize, numericPrecision, numericScale)
    End Function

End Class
