' Builds the service over a catalog: the constructor initializes the catalog's root resource, then
' links each directory data that names a referenced entity to the first entity with that name.
' Resources are enumerated root first, then the root's items. Directory datas are collected from
' every resource, and entities are the directory datas flagged as entities. A sample dictionary
' shared by all instances is filled by walking from a resolved resource up through its parents.
Imports System.Net.Http
Imports Sydadex.Sql

Partial Public Class ApiService
    Public Property ExecutedQueries As New List(Of String)
    ''' <summary>
    ''' Shared, so values recorded through one service instance are seen by every other.
    ''' </summary>
    Friend Shared ReadOnly SampleDictionary As New StringDictionary(Of String)

    Public Sub New(cat As CommonCatalog)
        Catalog = cat
        Dim Root As ApiResource = cat.ApiResourceRoot
        Root?.Initialize
        ' Materialized once, so the lookup below does not re-walk every resource for each
        ' directory.
        Dim CacheEntities = AllEntities.ToList
        For Each Directory As ApiData In AllDirectoryDatas()
            If Directory.ReferencedEntityName IsNot Nothing Then
                ' An unknown name leaves the reference Nothing, and duplicate names resolve to the
                ' first match.
                Directory.ReferencedEntity = CacheEntities.Where(Function(e) e.EntityName = Directory.ReferencedEntityName).FirstOrDefault
            End If
        Next
    End Sub

    Property Catalog As CommonCatalog

    Public Sub UpdateSampleDictionary(path As String)
        Dim Parts = path.GetUrlParts
        Dim CurrentResource = GetResource(path)
        While CurrentResource IsNot Nothing
            ' Each level stores its first variable paired with the last remaining part, and one
            ' part is dropped per parent climbed; for "orders/7" a leaf variable gets "7".
            If CurrentResource.Variables.Count Then
                SampleDictionary.AddOrUpdate(CurrentResource.Variables.First, Parts.Last)
            End If
            Parts = Parts.AllButLast.ToList
            CurrentResource = CurrentResource.Parent
        End While
    End Sub

    Function AllEntities() As IEnumerable(Of ApiData)
        Return AllDirectoryDatas() _
                    .Where(Function(d) d.IsEntity)
    End Function

    Public Function GenerateClientCode(lang As GeneratorLanguages) As String
        Return LanguageGenerator.Create(lang).ClientCode(Me)
    End Function

    Public Iterator Function AllResources() As IEnumerable(Of ApiResource)
        Dim Root = CType(Catalog.ApiResourceRoot, ApiResource)
        ' With no root, resources, directory datas and entities all come out empty.
        If Root Is Nothing Then Exit Function
        Yield Root
        For Each item In Root.AllItems
            Yield CType(item, ApiResource)
        Next
    End Function

    Public Iterator Function AllDirectoryDatas() As IEnumerable(Of ApiData)
        For Each R In AllResources()
            For Each d In r.AllDatas
                If d.IsDirectory Then Yield d
            Next
        Next
    End Function
End Class
