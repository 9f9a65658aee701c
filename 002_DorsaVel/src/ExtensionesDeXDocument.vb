' Renders an element's markup as HTML into a bitmap with the HtmlRenderer WinForms library; a
' rendering exception returns Nothing instead of propagating.
Imports System.Drawing
Imports System.Runtime.CompilerServices
Imports System.Xml.Linq

Public Module ExtensionesDeXDocument

#Region "Funciones públicas"
    <Extension>
    Public Function HtmlToImage(doc As XElement) As Image
        Dim content As String = doc.ToString

        Dim result As Image

        Try
            result = TheArtOfDev.HtmlRenderer.WinForms.HtmlRender.RenderToImage(content, 0, 0, Nothing, Nothing, Nothing, Nothing)

        Catch ex As Exception
            Return Nothing
        End Try


        Return result

    End Function
#End Region

End Module
