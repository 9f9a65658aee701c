' ReloadCatalog loads a fresh catalog, copies the old connection mode, custom connection and
' selected language onto it and reports success, restoring the old catalog if loading throws.
' ReloadCatalogIfNeeded rereads the catalog string and queues that reload through
' SessionInformation only when the string or user changed, rolling back on failure.
Imports System.Runtime.CompilerServices
Imports Sydadex.Sql


Partial Public Module ExtensionesDeCatalogLoader
  <Extension>
  Public Function ReloadCatalog(loader As ICatalogLoader) As Boolean

    Dim ok = False

    Dim catalog = loader.Catalog
    Dim mode = catalog.ConnectionMode
    Dim customConnection = catalog.CustomConnection
    Dim selectedLanguage = catalog.GetSelectedLanguage

    ' Cleared first so PerformLoadTask starts without a catalog; the catch puts the previous one
    ' back.
    loader.Catalog = Nothing

    Try

      loader.PerformLoadTask()
      ok = True

    Catch ex As Exception

      loader.Catalog = catalog

    End Try

    If ok Then

      loader.Catalog.ConnectionMode = mode
      loader.Catalog.CustomConnection = customConnection
      loader.Catalog.SetSelectedLanguage(selectedLanguage)

      loader.OnCatalogUpdated()

    End If

    Return ok

  End Function

  <Extension>
  Public Sub ReloadCatalogIfNeeded(loader As ICatalogLoader)

    Dim catalogStringBefore = loader.CatalogString
    Dim catalogBefore = loader.Catalog

    Try

      loader.ReadCatalogString()

      ' No reload when both the catalog string and the username are unchanged.
      If catalogStringBefore = loader.CatalogString AndAlso catalogBefore.User?.Username = loader.UserCatalog Then Return

      SessionInformation.Add("Recargar catálogo",
        Sub()
          If Not loader.ReloadCatalog() Then
            loader.CatalogString = catalogStringBefore
            loader.OnReloadIfNeededError()
          End If
        End Sub)

    Catch ex As Exception
      loader.Catalog = catalogBefore
      loader.CatalogString = catalogStringBefore

      loader.OnReloadIfNeededError()

    End Try

  End Sub

End Module
