Namespace Global.Sydadex.Sql
    ''' <summary>
    ''' A multipart name of a database object: [server].[database].[schema].[name].
    ''' </summary>
    Public Interface IIdentifier
        ReadOnly Property Name As String
        ReadOnly Property Schema As String
        ReadOnly Property Database As String
        ReadOnly Property Server As String
        ''' <summary>Bracketed parts joined by dots, e.g. [dbo].[Clientes].</summary>
        ReadOnly Property FullName As String
        ''' <summary>The name followed by the full name, e.g. Clientes ([dbo].[Clientes]).</summary>
        ReadOnly Property AliasWithFullName As String
        ReadOnly Property Parts As IList(Of String)
        ReadOnly Property Location As Location
        ''' <summary>Table, alias or ad hoc table (WITH name, #temporary).</summary>
        ReadOnly Property Type As IdentifierType
    End Interface
End Namespace
