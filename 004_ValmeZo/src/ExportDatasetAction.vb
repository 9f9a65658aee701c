' Exports tables from a data source into one DataSet saved to a file. Invoke uses Connection if
' set, or else the engine's connection. It gets the filtered table list from Tables, reads each
' listed table in full through ReadTable and adds it to the DataSet. The filled DataSet then goes
' to SaveDataset with the Output file. Output must be set; this is checked before any table is
' read.
Imports Crono.Sql

<SDL("EXPORT DATASET"), Category("Bulk")>
Public Class ExportDataSetAction
    Inherits EngineAction
#Region "Propiedades"
#Region "Connection"
    Private _Connection As IDataSource
    Public Property Connection() As IDataSource
        Get
            Return _Connection
        End Get
        Set(ByVal value As IDataSource)
            _Connection = value
        End Set
    End Property
#End Region

#Region "Output"
    Private _Output As IO.FileInfo
    Public Property Output() As IO.FileInfo
        Get
            Return _Output
        End Get
        Set(ByVal value As IO.FileInfo)
            _Output = value
        End Set
    End Property
#End Region


#Region "Include"
    Private _IncludeTables As IEnumerable(Of String)
    Public Property IncludeTables() As IEnumerable(Of String)
        Get
            Return _IncludeTables
        End Get
        Set(ByVal value As IEnumerable(Of String))
            _IncludeTables = value
        End Set
    End Property
#End Region

#Region "Exclude"
    Private _ExcludeTables As IEnumerable(Of String)
    Public Property ExcludeTables() As IEnumerable(Of String)
        Get
            Return _ExcludeTables
        End Get
        Set(ByVal value As IEnumerable(Of String))
            _ExcludeTables = value
        End Set
    End Property
#End Region
#End Region

    Public Overrides Sub Invoke(ByVal engine As EngineContext)
        If Output Is Nothing Then Throw New CronoException(Language.Literals.TheDestinationFileOutputMustBeDefined)

        Dim dt As New DataSet
        Dim conn = If(Connection, engine.Connection)
        Dim tables = Me.Tables(conn).ToList
        For Each tbl In tables
            Logger.WriteLine(String.Format(Language.Literals.ReadingParameter, tbl.FullTableName))

            Dim table = ReadTable(tbl, engine, conn)
            ' Tables are added in the order the source lists them, after filtering.
            dt.Tables.Add(table)
        Next
        SaveDataset(Output, dt)
    End Sub
    Private Function ReadTable(table As TableInfo, engine As EngineContext, conn As IDataSource) As DataTable
        Return conn.IfIsNull(engine.Connection).ReadTable(table.FullTableName)
    End Function

    ''' <summary>
    ''' Exclusions are matched on the bare TableName, inclusions on FullTableName, and exclusion
    ''' wins. An empty or unset include list selects every table not excluded. With includes
    ''' {"dbo.Clientes"} and excludes {"Clientes"}, dbo.Clientes is skipped.
    ''' </summary>
    Private Iterator Function Tables(connection As IDataSource) As IEnumerable(Of TableInfo)
        Dim excludes As New StringList
        Dim includes As New StringList

        If IncludeTables IsNot Nothing Then includes.AddRange(IncludeTables)
        If ExcludeTables IsNot Nothing Then excludes.AddRange(ExcludeTables)
        For Each tbl In connection.GetTablesInfo
            If excludes.Contains(tbl.TableName) Then
                Continue For
            ElseIf includes.Count = 0 Or includes.Contains(tbl.FullTableName) Then
                Yield tbl
            End If
        Next
    End Function
End Class
