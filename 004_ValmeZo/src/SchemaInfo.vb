' Describes one schema read from a row and sums its object counts. Its tables and routines come
' through the data source given at construction, either fetched with a schema-name filter or taken
' from a DatabaseInfo's lists by Load. Routines are kept after the first read.
' ForgetTablesAndRoutines clears both lists, so the next read goes back to the data source.
Imports Sydadex.Sql
Imports Sydadex.Sql.SydadexViews

''' <summary>
''' Information about a database schema
''' </summary>
Partial Public Class SchemaInfo
    Inherits ItemInfo(Of Schemas)

    Public Property DatabaseName As String
    Public Property SchemaName As String
    Public Property SchemaOwner As String
    Public Property CharacterSet As String
    Public Property ViewsCount As Integer
    Public Property TablesCount As Integer
    Public Property FunctionsCount As Integer
    Public Property ProceduresCount As Integer
    Public Property TotalObjects As Integer
    Private ReadOnly DataSource As IDataSource
    Private _Tables As List(Of TableInfo)
    Private _Routines As List(Of RoutineInfo)

    Public Sub New(ByVal row As DataRow, ds As IDataSource)
        MyBase.New(row)
        ' The counts are read in MyBase.New(row), so the total is summed after it; for example, 2
        ' views, 3 tables, 1 function and 0 procedures give 6.
        TotalObjects = ViewsCount + TablesCount + FunctionsCount + ProceduresCount
        DataSource = ds
    End Sub

    Private Function Filter() As String
        ' Quotes are doubled so a name such as a'b stays inside the filter's string literal.
        Return $"SchemaName='{SchemaName?.Replace("'", "''")}'"
    End Function

    ''' <summary>
    ''' Information about the tables in this schema
    ''' </summary>
    Public ReadOnly Property Tables As List(Of TableInfo)
        Get
            If _Tables Is Nothing Then
                Return DataSource.GetTablesInfo(Filter).ToList
            Else
                Return _Tables
            End If

        End Get
    End Property

    ''' <summary>
    ''' Routines in this schema
    ''' </summary>
    Public ReadOnly Property Routines As List(Of RoutineInfo)
        Get
            If _Routines Is Nothing Then
                _Routines = DataSource.GetRoutinesInfo(Filter).ToList
            End If
            Return _Routines
        End Get
    End Property

    Public Sub ForgetTablesAndRoutines()
        _Tables = Nothing
        _Routines = Nothing
    End Sub

    Public Function HasObjects() As Boolean
        Return TotalObjects > 0
    End Function

    Public Sub Load(db As DatabaseInfo)
        _Routines = db.AllRoutines.Where(Function(r) r.SchemaName = SchemaName).ToList
        _Tables = db.AllTables.Where(Function(r) r.SchemaName = SchemaName).ToList
    End Sub

End Class
