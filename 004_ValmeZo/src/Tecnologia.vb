' Three provider factories for the Tecnologia base: ODBC, OLE DB and SQL Server. Each is tagged
' with the DataProviders value it serves and creates its provider's connection, command, data
' adapter and parameter objects. Every parameterless NewConnection reports a construction failure
' through ExcepcionSilenciosa and then returns Nothing rather than throwing. The StringBuilder
' overloads build on it: they cast to the concrete connection type and, when a log is given,
' append each provider info message to it as a line.
Imports System.Data.Odbc
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Text
Imports Sydadex
Imports Sydadex.Sql
<Mark(DataProviders.ODBC)>
Public Class TecnologiaODBC : Inherits Tecnologia

    ''' <summary>
    ''' The braces are the ODBC connection-string syntax for naming a driver whose name contains
    ''' spaces and punctuation.
    ''' </summary>
    Public Const DefaultExcelDriver As String = "{Microsoft Excel Driver (*.xls, *.xlsx, *.xlsm, *.xlsb)}"

    Public Overrides Function NewConnection() As System.Data.Common.DbConnection
        Try
            Return New OdbcConnection
        Catch ex As Exception
            ex.ExcepcionSilenciosa()
        End Try
        Return Nothing
    End Function

    Public Overrides Function NewConnection(log As StringBuilder) As System.Data.Common.DbConnection
        Dim Con = CType(Me.NewConnection, System.Data.Odbc.OdbcConnection)
        ' The handler captures the log, so messages keep accumulating for as long as the
        ' connection raises InfoMessage. With a Nothing log no handler is attached.
        If log IsNot Nothing Then AddHandler Con.InfoMessage, Sub(sender As Object, args As OdbcInfoMessageEventArgs) log.AppendLine(args.Message)
        Return Con
    End Function

    Public Overrides Function NewCommand() As System.Data.Common.DbCommand
        Return New System.Data.Odbc.OdbcCommand
    End Function

    Public Overrides Function NewDataAdapter() As System.Data.Common.DbDataAdapter
        Return New System.Data.Odbc.OdbcDataAdapter
    End Function

    Public Overrides Function NewDbParameter() As System.Data.Common.DbParameter
        Return New System.Data.Odbc.OdbcParameter
    End Function

End Class

''' <summary>
''' Mirrors the ODBC factory but uses the OLE DB classes.
''' </summary>
<Mark(DataProviders.OLEDB)>
Public Class TecnologiaOLEDB : Inherits Tecnologia

    Public Overrides Function NewCommand() As System.Data.Common.DbCommand
        Return New System.Data.OleDb.OleDbCommand
    End Function

    Public Overrides Function NewConnection() As System.Data.Common.DbConnection
        Try
            Return New OleDbConnection
        Catch ex As Exception
            ex.ExcepcionSilenciosa()
        End Try
        Return Nothing
    End Function

    Public Overrides Function NewConnection(log As StringBuilder) As System.Data.Common.DbConnection
        Dim Con = CType(Me.NewConnection, System.Data.OleDb.OleDbConnection)
        ' The cast above is needed because InfoMessage exists only on the concrete
        ' OleDbConnection, not on DbConnection.
        If log IsNot Nothing Then AddHandler Con.InfoMessage, Sub(sender As Object, args As OleDbInfoMessageEventArgs) log.AppendLine(args.Message)
        Return Con
    End Function

    Public Overrides Function NewDataAdapter() As System.Data.Common.DbDataAdapter
        Return New System.Data.OleDb.OleDbDataAdapter
    End Function

    Public Overrides Function NewDbParameter() As System.Data.Common.DbParameter
        Return New System.Data.OleDb.OleDbParameter
    End Function

End Class

<Mark(DataProviders.SqlServer)>
Public Class TecnologiaSqlServer : Inherits Tecnologia

    Public Overrides Function NewConnection() As System.Data.Common.DbConnection
        Try
            ' With FireInfoMessageEventOnUserErrors False, SQL Server errors still surface as
            ' SqlException instead of being diverted into InfoMessage. As a result, the log
            ' overload only records informational messages.
            Return New SqlConnection With {.FireInfoMessageEventOnUserErrors = False}

        Catch ex As Exception

            ex.ExcepcionSilenciosa()

        End Try
        Return Nothing
    End Function

    Public Overrides Function NewConnection(log As StringBuilder) As System.Data.Common.DbConnection
        Dim Con = CType(Me.NewConnection, SqlConnection)
        ' Every message from one execution, such as PRINT output, is appended as its own line in
        ' arrival order.
        If log IsNot Nothing Then AddHandler Con.InfoMessage, Sub(sender As Object, args As SqlInfoMessageEventArgs) log.AppendLine(args.Message)
        Return Con
    End Function
    Public Overrides Function NewCommand() As System.Data.Common.DbCommand
        Return New SqlCommand
    End Function

    Public Overrides Function NewDataAdapter() As System.Data.Common.DbDataAdapter
        Return New SqlDataAdapter
    End Function

    ''' <summary>
    ''' The base type is returned so callers stay provider-neutral.
    ''' </summary>
    Public Overrides Function NewDbParameter() As System.Data.Common.DbParameter
        Return New SqlParameter
    End Function

End Class
