''' <summary>
''' Contracts for recently used files. Each entry has a location, a date and a pinned flag, and a
''' catalog entry adds its guid and preferred language. Collections expose pinned and unpinned
''' entries separately, and several members carry earlier names as Sql.ObsoleteName.
''' </summary>
Public Interface IRecentFile
    Property Location As ILocation
    <Sql.ObsoleteName("Fecha")> Property [Date] As Date
    <Sql.ObsoleteName("Anclado")> Property Pinned As Boolean
End Interface

<Sql.SDL("RECENTLY USED CATALOG")>
<Sql.ObsoleteName("RecentCatalog")>
Public Interface IRecentCatalog
    Inherits IRecentFile
    Property CatalogGuid As String
    Property PreferredLanguage As Languages
End Interface

''' <summary>
''' T is covariant (Out), so IUserProperties of a type derived from RecentFile can be used where
''' IUserProperties(Of RecentFile) is expected.
''' </summary>
Public Interface IUserProperties(Of Out T As RecentFile)
    <Sql.ObsoleteName("ArchivosRecientes")> ReadOnly Property RecentFiles As IEnumerable(Of T)
End Interface

Public Interface IRecentFileCollection
    ''' <summary>
    ''' Pinned and Unpinned are non-generic IEnumerable, so their items come out typed as Object.
    ''' </summary>
    ReadOnly Property Pinned As IEnumerable
    ReadOnly Property Unpinned As IEnumerable
End Interface
