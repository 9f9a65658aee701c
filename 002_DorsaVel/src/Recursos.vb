' Loads this library's embedded resources through WPF pack URIs. Bitmaps are read once from a
' resource stream, frozen and cached by URI, so repeated requests return the same instance. UriOf
' maps such an image back to its URI through that cache.
Imports ValmeZo
Imports Crono.Sql
Imports System.IO
Imports System.IO.Packaging
Imports System.Text
Imports System.Windows
Imports System.Windows.Media
Imports System.Windows.Media.Imaging

Public Module Recursos


    ''' <summary>
    ''' Cache keyed by resolved pack URI; each value is a frozen image shared by every caller.
    ''' </summary>
    Private LoadedImages As New Dictionary(Of Uri, BitmapImage)

    ''' <summary>
    ''' Reading UriSchemePack makes sure the pack scheme is registered before any pack URI is
    ''' parsed.
    ''' </summary>
    Sub New()
        Dim packScheme = PackUriHelper.UriSchemePack
    End Sub

    Public Function CreateResourceUri(assemblyName As String, filePath As String) As Uri

        If filePath.IsNotNullOrEmpty AndAlso filePath.StartsWith("pack://application:,,,/") Then
            Return New Uri(filePath, UriKind.Absolute)
        Else
            Return New Uri($"pack://application:,,,/{assemblyName};component/{filePath.TrimStart("/"c)}", UriKind.Absolute)
        End If

    End Function

    ''' <summary>
    ''' Crea un URI para un archivo embebido, independientemente del proyecto en que se esté utilizando
    ''' </summary>
    ''' <param name="file">Ruta en el proyecto del archivo </param>
    Public Function CreateResourceUri(file As String) As Uri
        ' Always resolves against the DorsaVel assembly, so callers in other projects still get
        ' this library's files.
        Return CreateResourceUri("DorsaVel", file)
    End Function

    Private Function BitmapImageRotated(file As String, rotation As Rotation) As BitmapImage
        Try
            Dim bi As New BitmapImage
            bi.BeginInit()
            bi.UriSource = CreateResourceUri(file)
            bi.Rotation = rotation
            bi.EndInit()
            Return bi
        Catch ex As Exception
            Throw New Exception($"{Language.Literals.ResourceNotFoundColon} {file}")
        End Try
    End Function

    ''' <summary>
    ''' Si el bitmapImage es un embedded resource, devolverá el URI del mismo. Si no se definió en un embedded resource, devolverá nothing.
    ''' </summary>
    Public Function UriOf(bitmapImage As ImageSource) As Uri

        ' Images loaded by BitmapImage here use StreamSource, so their UriSource is Nothing and
        ' they are found by reference in the cache instead.
        If TypeOf bitmapImage Is BitmapImage AndAlso DirectCast(bitmapImage, BitmapImage).UriSource IsNot Nothing Then
            Return DirectCast(bitmapImage, BitmapImage).UriSource
        Else
            Dim uri = AbsoluteUri(bitmapImage)
            If uri IsNot Nothing AndAlso uri.IsAbsoluteUri Then
                Return uri
            Else
                ' ToList snapshots the cache before searching; the result is Nothing when no
                ' cached entry holds this instance.
                Return LoadedImages.
                    ToList.
                    Where(Function(keyValue) keyValue.Value Is bitmapImage).
                    Select(Function(keyValue) keyValue.Key).
                    FirstOrDefault

            End If

        End If

    End Function

    Public Function BitmapImage(file As String) As BitmapImage
        Try
            Dim uri = CreateResourceUri(file)
            ' A cache hit returns the earlier frozen instance without reopening the resource.
            If LoadedImages.ContainsKey(uri) Then Return LoadedImages.Item(uri)
            Dim bi As New BitmapImage
            bi.BeginInit()
            bi.StreamSource = GetResourceStream(uri)
            bi.EndInit()
            ' Freezing makes the image read-only and usable from other threads.
            bi.Freeze()
            LoadedImages.Item(uri) = bi
            Return bi
        Catch ex As IO.IOException
            Throw
        Catch ex As Exception
            Throw New Exception($"{Language.Literals.ErrorLocatingResourceColon} {file}", ex)
        End Try
    End Function

    Public Function ReadTextFile(absoluteUri As Uri) As String

        ' Decodes as UTF-8; disposing the reader also closes the resource stream.
        Using reader As New StreamReader(GetResourceStream(absoluteUri), Encoding.UTF8)
            Return reader.ReadToEnd
        End Using
    End Function

    Public Function GetResourceStream(absoluteUri As ResourcePathString) As Stream
        Return GetResourceStream(absoluteUri.Uri)
    End Function

    Public Function GetResourceStream(absoluteUri As Uri) As Stream
        Return ExtensionesDeUriResource.GetResourceStream(absoluteUri)
    End Function
End Module
