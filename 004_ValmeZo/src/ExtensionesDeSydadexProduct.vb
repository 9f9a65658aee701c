' Extension methods that map a product to its release name and use that name to ask the update
' services for the latest version and release history.
Imports System.Runtime.CompilerServices

Public Module ExtensionesDeSydadexProduct

    <Extension> Public Function ProductReleaseName(prod As SydadexProducts) As String
        ' Three products have fixed release names; any other falls back to its enum member name.
        If prod = SydadexProducts.SydadexErp Then
            Return "SydadexOblavan"
        ElseIf prod = SydadexProducts.SydadexConsole Then
            Return "Sydadex"
        ElseIf prod = SydadexProducts.TelviZo Then
            Return "TelviZo"
        End If
        Return prod.ToString
    End Function

    <Extension> Public Function LastVersionAvailable(product As SydadexProducts) As Version
        ' Both version lookups and GetHistory key on this same release name, so changing a name
        ' here moves all three.
        Return AutomaticUpdates.TryGetLastVersionTxt(product.ProductReleaseName)
    End Function

    <Extension> Public Function LastVersionAvailable32(product As SydadexProducts) As Version
        ' The 32-bit build is looked up under the release name plus "32", for example
        ' "TelviZo32".
        Return AutomaticUpdates.TryGetLastVersionTxt(product.ProductReleaseName & "32")
    End Function

    <Extension> Public Function GetHistory(product As SydadexProducts) As IEnumerable(Of ReleaseItem)
        Return UpdatesWeb.GetHistory(product.ProductReleaseName)
    End Function
End Module
