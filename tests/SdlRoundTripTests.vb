Imports System.IO
Imports Sydadex.Sql
Imports ValmeZo

''' <summary>
''' Objects saved in SDL read back as they were written.
''' </summary>
Public Class SdlRoundTripTests

    <Theory>
    <InlineData(BasicFormatTypes.Hyperlink)>
    <InlineData(BasicFormatTypes.TextWithoutFormat)>
    Public Sub ACatalogItemWithABasicFormatIsReadBackFromItsFile(formatType As BasicFormatTypes)
        ' Each run builds a catalog with one item whose format is a BasicFormat of the theory's
        ' type.
        Dim catalog As New CommonCatalog With {.Name = "Ventas", .Items = {New CommonBusinessItem With {.Name = "Web", .Format = New BasicFormat With {.FormatType = formatType}}}}
        Dim file As New FileInfo(Path.Combine(Path.GetTempPath(), $"formats-{Guid.NewGuid():N}.catalog"))
        ' Saving and reading through the ICommonCatalog interface means the reader must restore
        ' BasicFormat from the file, which IsType then checks. The temporary file is deleted
        ' before the assert runs.
        file.SaveObject(Of ICommonCatalog)(catalog)
        Dim read = file.SydadexDeserialize(Of ICommonCatalog)()
        file.Delete()
        Assert.Equal(formatType, Assert.IsType(Of BasicFormat)(read.Items.Cast(Of ICommonBusinessItem).Single.Format).FormatType)
    End Sub

End Class
