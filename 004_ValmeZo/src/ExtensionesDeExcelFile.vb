Imports System.IO
Imports System.Runtime.CompilerServices
Imports Sydadex.Sql

Public Module ExtensionesDeExcelFile

    ''' <summary>
    ''' ODBC data source that reads the workbook through the Excel driver, in the form the other
    ''' bulk actions use: "Driver={...};Dbq=C:\in\sales.xlsx;".
    ''' </summary>
    <Extension>
    Public Function ExcelOdbcConnection(file As FileInfo, Optional driver As String = TecnologiaODBC.DefaultExcelDriver) As IDataSource
        Return New DatasourceGeneric With {.ConnectionString = $"Driver={driver};Dbq={file.FullName};"}
    End Function

End Module
