Public Enum SqlServerVersions
    <NonTranslatableDescriptionAttribute("(localdb)\v11.0")>
    v11
    <NonTranslatableDescriptionAttribute("(localdb)\v12.0")>
    v12
    <NonTranslatableDescriptionAttribute("(localdb)\MSSQLLocalDB")>
    [MSSQLLocalDB]
    ''' <summary>
    ''' Other has no description, unlike the three LocalDB entries.
    ''' </summary>
    Other
    ''' <summary>
    ''' The names of the server versions: LocalDB v11.0 came with SQL Server 2012, v12.0 with 2014.
    ''' </summary>
    <NonTranslatableDescriptionAttribute("(localdb)\v11.0")>
    SqlServer2012 = v11
    <NonTranslatableDescriptionAttribute("(localdb)\v12.0")>
    SqlServer2014 = v12
    ''' <summary>
    ''' A server named by the user.
    ''' </summary>
    Custom = Other
    ''' <summary>
    ''' SQL Server 2008 R2 had no LocalDB: its local server is the default Express instance.
    ''' </summary>
    <NonTranslatableDescriptionAttribute(".\SQLEXPRESS")>
    SqlServer2008R2
End Enum
