' Keeps a stored list of recently opened catalogs, and each entry remembers a catalog guid and a
' preferred language. Every shared method reloads the list by deserializing Files.RecentCatalogs,
' changes the entries, and writes the whole list back with CreateOrUpdate, so nothing is kept in
' memory between calls. The list is wrapped in a RecentFileCollection, which orders the entries by
' pin state and date.
Imports Sydadex.Sql

Partial Public Class RecentCatalog
  Inherits RecentFile
  Implements IRecentCatalog

#Region "Métodos estáticos"

  Public Shared Function RecentlyUsedCatalogs() As RecentFileCollection(Of RecentCatalog)
    Dim ret = Files.RecentCatalogs.TrySydadexDeserialize(Of IEnumerable(Of RecentCatalog))
    ' When deserializing gives Nothing, an empty array is used, so callers always receive a
    ' collection.
    If ret Is Nothing Then ret = {}
    Return New RecentFileCollection(Of RecentCatalog)(ret)
  End Function

  Public Shared Sub UpdateRecentCatalog(definition As CatalogDefinition, catGuid As String)
    UpdateRecentCatalog(definition.Location, catGuid)
  End Sub

  ''' <summary>
  ''' Todos los catálogos diferentes en memoria (por la ruta)
  ''' </summary>
  Public Shared Sub UpdateRecentCatalog(fileLocation As IReadableFileLocation, catGuid As String)
    Dim ret = RecentlyUsedCatalogs()
    ' FindRecentFile returns the entry with the same location, or creates and adds one. An empty
    ' catGuid keeps any guid that is already stored.
    Dim rec = ret.FindRecentFile(fileLocation, False)
    If Not catGuid.IsNullOrEmpty Then rec.CatalogGuid = catGuid
    rec.Date = Date.Now
    Files.RecentCatalogs.CreateOrUpdate(ret.SydadexSerialize)
  End Sub

  Public Shared Sub ChangeCatalogPreferredLanguage(cat As ICommonCatalog, lang As Languages)
    Dim recientes = RecentlyUsedCatalogs()
    ' Only entries whose stored guid matches are changed. If cat or its Guid is Nothing, no entry
    ' matches and the list is written back unchanged.
    For Each reciente In recientes.Where(Function(c) cat?.Guid IsNot Nothing AndAlso cat.Guid.EsIgualA(c.CatalogGuid))
      reciente.PreferredLanguage = lang
    Next
    Files.RecentCatalogs.CreateOrUpdate(recientes.SydadexSerialize)
  End Sub

  Public Shared Function GetCatalogPreferredLanguage(cat As ICommonCatalog) As Languages
    Dim lang = RecentlyUsedCatalogs _
                .Where(Function(c) Not c.CatalogGuid.IsNullOrEmpty AndAlso Not c.PreferredLanguage.IsDefaultLanguage AndAlso c.CatalogGuid.EsIgualA(cat.Guid)) _
                .Select(Function(c) c.PreferredLanguage) _
                .FirstOrDefault
    ' Order of resolution: with no stored preference, the concrete system language is used; a
    ' stored language that the catalog still offers is kept; any other stored language falls back
    ' to the catalog default.
    If lang.IsDefaultLanguage Then
      Return lang.ConcreteSystemLanguage
    ElseIf cat.TodosLosIdiomasDelCatalogo.Contains(lang) Then
      Return lang
    Else
      Return cat.DefaultLanguage
    End If
  End Function

  Public Shared Sub LoadPreferedCatalogLanguages()
    For Each c In RecentlyUsedCatalogs()
      If c.CatalogGuid.IsNotNullOrEmpty AndAlso Not c.PreferredLanguage.IsDefaultLanguage Then
        c.CatalogGuid.SetSelectedCatalogLanguage(c.PreferredLanguage)
      End If
    Next
  End Sub

#End Region


#Region "Implementación de IRecentCatalog"

  Public Property CatalogGuid As String Implements IRecentCatalog.CatalogGuid

  Public Property PreferredLanguage As Languages Implements IRecentCatalog.PreferredLanguage

  ReadOnly Property EsCatalogoRemoto As Boolean
    Get
      Return TypeOf Me.Location IsNot FileLocation
    End Get
  End Property

#End Region

  ''' <summary>
  ''' The recent object of a catalog is its definition, read from where it was opened.
  ''' </summary>
  Protected Overrides Function ObjetoReciente() As Object
    ' CType throws if Location is not an IReadableFileLocation.
    Return New CatalogDefinition(CType(Me.Location, IReadableFileLocation))
  End Function

End Class
