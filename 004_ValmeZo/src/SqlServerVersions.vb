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
    ''' SQL Server 2008 R2 had no LocalDB: its local server is the default Express instance.
    ''' </summary>
    <NonTranslatableDescriptionAttribute(".\SQLEXPRESS")>
    SqlServer2008R2
End Enum
