''' <summary>
''' Data access providers; SqlServer is value 0 and so the default, followed by ODBC and OLEDB.
''' </summary>
Public Enum DataProviders
    SqlServer
    ODBC
    OLEDB
End Enum
