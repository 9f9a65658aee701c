' Turns WPF elements into DevExpress print links and sends them to a print preview or to files.
' Elements that implement IPrintable supply their own link. Any other element is printed as a
' single image: it is resized for the time being to fit a 600x900 or 900x600 box, captured when
' the detail area is created, and its old size or bindings are put back once the document is
' built. Exportar picks the target file, lets elements with their own export handle it, and
' otherwise sends the link to image, XPS or a reflected ExportTo method by export type.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports ValmeZo
Imports Crono.Sql
Imports DevExpress.Xpf.Printing
Imports DevExpress.XtraPrinting

Public Module Exportacion
    Private Sub CrearPreviewPrintFrameworkElement(sender As FrameworkElement, e As CreateAreaEventArgs)
        ' The detail area's data is whatever ObtenerImagen returns for the element at the moment
        ' the area is built, so it reflects the temporary size set before the document is created.
        e.Data = sender.ObtenerImagen
    End Sub

    Private _DefaultPrintTemplate As DataTemplate
    ''' <summary>
    ''' Loaded once from the PrintTemplate.xaml resource dictionary on first use; every later image
    ''' link reuses the same template.
    ''' </summary>
    Private ReadOnly Property DefaultPrintTemplate As DataTemplate
        Get
            If _DefaultPrintTemplate Is Nothing Then
                _DefaultPrintTemplate = DirectCast((New ResourceDictionary() With {
                    .Source = New Uri("pack://application:,,,/DorsaVel;component/Themes/PrintTemplate.xaml")})("PrintTemplate"), DataTemplate)
            End If
            Return _DefaultPrintTemplate
        End Get
    End Property

    ''' <summary>
    ''' Crea un documento lógico para imprimir un control o imprimir varios juntos.
    ''' </summary>
    ''' <param name="controlToExport">Control a imprimir.</param>
    ''' <param name="documentName">Nombre del documento.</param>
    ''' <returns>Ejecuta una acción para imprimir o exportar el control.</returns>
    Public Function CrearDocumentoExportar(controlToExport As FrameworkElement, documentName As String) As LinkBase
        ' Any failure while building the link is rethrown as a CronoException carrying the generic
        ' export message, with the original exception as its inner exception.
        Try
            Dim print As LinkBase
            If TypeOf controlToExport Is IPrintable Then
                print = DirectCast(controlToExport, IPrintable).PrintableLink
            Else
                print = CrearImagePrintableLink(controlToExport, documentName, True)
            End If
            ' Paper size and name are applied to both kinds of link, including the one an
            ' IPrintable element supplies.
            print.PaperKind = System.Drawing.Printing.PaperKind.A4
            print.DocumentName = documentName
            Return print
        Catch ex As Exception
            Throw New CronoException(ValmeZo.Language.Literals.AnUnexpectedErrorOccurredWhileExportingInformation, ex, False)
        End Try
    End Function

    Public Function CrearImagePrintableLink(controlToExport As FrameworkElement) As DevExpress.Xpf.Printing.SimpleLink
        ' The public overload leaves paper kind and document name unset.
        Return CrearImagePrintableLink(controlToExport, Nothing, False)
    End Function

    Private Function CrearImagePrintableLink(controlToExport As FrameworkElement, documentName As String,
                                             configurarDocumento As Boolean) As DevExpress.Xpf.Printing.SimpleLink
        Dim print As New DevExpress.Xpf.Printing.SimpleLink(Exportacion.DefaultPrintTemplate, 1)
        ' For a ScrollViewer, its content is sized and captured instead of the viewer; the content
        ' must be a FrameworkElement or DirectCast throws.
        If TypeOf controlToExport Is ScrollViewer Then
            controlToExport = DirectCast(DirectCast(controlToExport, ScrollViewer).Content, FrameworkElement)
        End If

        ' The bindings and local sizes are saved first, because ResizeProportional writes local
        ' Width and Height values that replace any binding on those properties.
        Dim widthBinding = controlToExport.GetBindingExpression(FrameworkElement.WidthProperty)
        Dim heightBinding = controlToExport.GetBindingExpression(FrameworkElement.HeightProperty)
        Dim oldWidth As Double = controlToExport.Width
        Dim oldHeight As Double = controlToExport.Height

        ' Taller than wide uses a portrait 600x900 box; wider or square uses landscape with a
        ' 900x600 box.
        If controlToExport.ActualHeight > controlToExport.ActualWidth Then
            'Vertical
            ResizeProportional(controlToExport, 600, 900)
        Else
            'Horizontal
            print.Landscape = True
            ResizeProportional(controlToExport, 900, 600)
        End If
        AddHandler print.CreateDetail, Sub(s As Object, e As CreateAreaEventArgs) CrearPreviewPrintFrameworkElement(controlToExport, e)
        ' Runs after the document is built: a size with no binding gets its old local value back
        ' (which may be NaN for an automatic size), and a bound size gets its original binding
        ' applied again.
        AddHandler print.CreateDocumentFinished, Sub()
                                                     If widthBinding Is Nothing Then
                                                         controlToExport.Width = oldWidth
                                                     Else
                                                         controlToExport.SetBinding(FrameworkElement.WidthProperty, widthBinding.ParentBindingBase)
                                                     End If

                                                     If heightBinding Is Nothing Then
                                                         controlToExport.Height = oldHeight
                                                     Else
                                                         controlToExport.SetBinding(FrameworkElement.HeightProperty, heightBinding.ParentBindingBase)
                                                     End If
                                                 End Sub
        If configurarDocumento Then
            print.PaperKind = System.Drawing.Printing.PaperKind.A4
            print.DocumentName = documentName
        End If
        ' The document is built here, after the resize and both handlers are in place, so the
        ' capture sees the resized element and the restore follows it.
        print.CreateDocument(True)
        Return print
    End Function

    Private Sub ResizeProportional(ele As FrameworkElement, maxWidth As Integer, maxHeight As Integer)
        ' Scales both sides by the smaller ratio so the element keeps its aspect ratio. Example:
        ' 400x100 in a 900x600 box gives ratios 2.25 and 6, so 2.25 is used and the result is
        ' 900x225.
        Dim relationWidth As Double = maxWidth / ele.ActualWidth
        Dim relationHeight As Double = maxHeight / ele.ActualHeight

        Dim relation As Double = Math.Min(relationWidth, relationHeight)

        ' CInt rounds to the nearest whole number, with halves going to the even value.
        ele.Width = CInt(ele.ActualWidth * relation)
        ele.Height = CInt(ele.ActualHeight * relation)
    End Sub

    ''' <summary>
    ''' Imprime un control.
    ''' </summary>
    ''' <param name="ele">Control a imprimir.</param>
    ''' <param name="documentName">Nombre del documento.</param>
    Public Sub Imprimir(ele As FrameworkElement, documentName As String)
        Dim link = CrearDocumentoExportar(ele, documentName)
        ' Clears any override cursor before the modal preview opens; the preview is owned by the
        ' Window that contains the element.
        Mouse.OverrideCursor = Nothing
        link.ShowPrintPreviewDialog(ele.VisualTreeAncestor(Of Window))
    End Sub

    ''' <summary>
    ''' Exporta un control (Pide que seleccionen un archivo.) 
    ''' </summary>
    ''' <param name="documentName">Nombre del documento.</param>
    ''' <param name="ele">Control a exportar.</param>
    ''' <param name="ext">Tipo archivo a exportar</param>
    ''' <param name="openfile">Si está en True, abre el archivo después de crearlo.</param>
    Public Function Exportar(ele As FrameworkElement, ext As ExportTypes, documentName As String, Optional openfile As Boolean = True) As IO.FileInfo
        Dim archivo As IO.FileInfo = Nothing
        ' For images the user picks the path in a save dialog; if that returns Nothing, nothing is
        ' exported and Nothing is returned. Other types go to a temporary file whose extension
        ' comes from the type's description.
        If ext = ExportTypes.Image Then
            archivo = SaveFileDialog.SelectFile(New SaveFileDialogOptions With {.DefaultFileName = documentName, .Extensions = ValmeZo.ExtensionesDeFileInfo.ImageFileExtensions})
        Else
            archivo = ValmeZo.TempDirectory.GetTempFile(ext.DescriptionAttribute)
        End If

        If archivo IsNot Nothing Then
            ' The read-only flag is cleared so the export can overwrite a file that an earlier
            ' call opened and locked.
            If archivo.ExistsNow AndAlso archivo.IsReadOnly Then
                archivo.IsReadOnly = False
            End If
            ' An element's own export is used only when it reports that it handles this export
            ' type; otherwise the usual link is built.
            If TypeOf ele Is IPrintableWithCustomExport AndAlso DirectCast(ele, IPrintableWithCustomExport).IsCustomPrintableForType(ext) Then
                DirectCast(ele, IPrintableWithCustomExport).CustomExport(ext, archivo)
            Else
                Exportar(CrearDocumentoExportar(ele, documentName), ext, archivo)
            End If

            ' The finished file is marked read-only and then opened; a later export to the same
            ' path clears the flag again at the check above.
            If openfile AndAlso archivo.ExistsNow Then
                archivo.IsReadOnly = True
                archivo.Start()
            End If
        End If
        Return archivo
    End Function

    ''' <summary>
    ''' Exporta link previamente creado.
    ''' </summary>
    ''' <param name="print">Link creado.</param>
    ''' <param name="ext">Tipo archivo a exportar.</param>
    ''' <param name="file">Archivo a exportar.</param>
    Public Sub Exportar(print As LinkBase, ext As ExportTypes, file As IO.FileInfo)
        If ext = ExportTypes.Image Then
            ExportarImagen(print, file)
        ElseIf ext = ExportTypes.XPS Then
            ExportarXPS(print, file)
        Else
            ' The method name is built from the title-cased description, so a description "pdf"
            ' would call ExportToPdf(String). If no such method exists, GetMethod returns Nothing
            ' and the Invoke call throws.
            print.GetType().GetMethod(String.Format("ExportTo{0}", ext.DescriptionAttribute.ToTitleCase), New Type() {GetType(String)}).Invoke(print, file.FullName)
        End If
    End Sub

    Private Sub ExportarImagen(print As LinkBase, archivo As IO.FileInfo)
        Dim imageformat As System.Drawing.Imaging.ImageFormat
        ' The extension is matched in lower case; only these six spellings are accepted, so for
        ' example ".jpg" or ".tif" reaches the exception.
        Select Case archivo.Extension.ToLowerInvariant
            Case ".png" : imageformat = System.Drawing.Imaging.ImageFormat.Png
            Case ".jpeg" : imageformat = System.Drawing.Imaging.ImageFormat.Jpeg
            Case ".bmp" : imageformat = System.Drawing.Imaging.ImageFormat.Bmp
            Case ".gif" : imageformat = System.Drawing.Imaging.ImageFormat.Gif
            Case ".tiff" : imageformat = System.Drawing.Imaging.ImageFormat.Tiff
            Case ".emf" : imageformat = System.Drawing.Imaging.ImageFormat.Emf
            Case Else : Throw New Exception(ValmeZo.Language.Literals.NotImplementedFormat)
        End Select
        ' The System.Drawing format is converted to DevExpress's image format type before the
        ' export.
        print.ExportToImage(archivo.FullName, CType(imageformat, DevExpress.Drawing.DXImageFormat))
    End Sub

    Private Sub ExportarXPS(print As LinkBase, file As IO.FileInfo)
        print.ExportToXps(file.FullName, New XpsExportOptions())
    End Sub
End Module
