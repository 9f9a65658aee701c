' File helpers for deleting with an error box, renaming directly or through a save dialog, copying
' names and paths to the clipboard, and converting files to images. ToImageSource keeps one shell
' icon per extension in a module-wide cache. For a file that does not exist, it creates an empty
' temporary file with the same extension, recurses to extract that file's associated icon, then
' deletes the file. ToBitmapImage reads an image file fully into a frozen bitmap.
Imports System.IO
Imports System.Windows
Imports System.Windows.Interop
Imports System.Windows.Media
Imports System.Windows.Media.Imaging
Imports ValmeZo
Imports Crono.Sql

Public Module ExtensionesDeFileInfo
    ''' <summary>
    ''' Filled only by ToImageSource and never cleared here, so the first icon obtained for an
    ''' extension is reused for every later file with that extension.
    ''' </summary>
    Private ReadOnly ExtensionsIcons As New StringDictionary(Of ImageSource)

    ''' <summary>
    ''' Releases the GDI bitmap handle made by GetHbitmap. It is called in a Finally block so the
    ''' handle is freed even when conversion or caching throws.
    ''' </summary>
    Private Declare Function DeleteObject Lib "gdi32.dll" (hObject As IntPtr) As Boolean

    <Runtime.CompilerServices.Extension()>
    Public Sub TryDelete(file As FileInfo)
        Try
            file.Delete()
        Catch ex As Exception
            UserInteraction.BoxError(ex)
        End Try
    End Sub

    <Runtime.CompilerServices.Extension()>
    Public Function Renombrar(origen As FileInfo, newPath As String) As FileInfo
        File.Move(origen.FullName, newPath)
        ' Refresh makes the original object report the old path as gone, while the returned
        ' FileInfo describes the new location.
        origen.Refresh()
        Return New FileInfo(newPath)
    End Function

    <Runtime.CompilerServices.Extension()>
    Public Sub Renombrar(origen As FileInfo, newFile As FileInfo)
        Renombrar(origen, newFile.FullName)
        ' Refreshes the caller's target object so its Exists and Length describe the moved file.
        newFile.Refresh()
    End Sub

    <Runtime.CompilerServices.Extension()>
    Public Function Renombrar(origen As FileInfo) As FileInfo
        If File.Exists(origen.FullName) Then
            Dim dialogSK = SaveFileDialog.CreateNew(New SaveFileDialogOptions With {.DefaultFileName = origen.Name, .InitialDirectory = origen.Directory})
            ' Nothing is returned when the dialog is cancelled or the chosen path equals the
            ' current one ignoring case. For example, choosing C:\A\Report.txt for c:\a\report.TXT
            ' renames nothing.
            If dialogSK.ShowDialog AndAlso dialogSK.FileName.ToUpperInvariant <> origen.FullName.ToUpperInvariant Then
                Try
                    Return origen.Renombrar(dialogSK.FileName)
                Catch ex As Exception
                    ' Move failures, such as a target that already exists, are shown to the user,
                    ' and Nothing is returned.
                    Box(ex)
                End Try
            End If
        End If
        Return Nothing
    End Function

    <Runtime.CompilerServices.Extension>
    Public Function ToImageSource(fileinfo As FileInfo) As ImageSource
        ' A cache hit skips icon extraction, even for files that no longer exist.
        If ExtensionsIcons.ContainsKey(fileinfo.Extension) Then
            Return ExtensionsIcons(fileinfo.Extension)
        ElseIf fileinfo.ExistsNow Then
            Try
                Using fileIcon As System.Drawing.Icon = System.Drawing.Icon.ExtractAssociatedIcon(fileinfo.FullName)
                    Using iconBitmap As System.Drawing.Bitmap = fileIcon.ToBitmap
                        Dim hBitmap As IntPtr = iconBitmap.GetHbitmap
                        Try
                            Dim iconSource As BitmapSource = System.Windows.Interop.Imaging.CreateBitmapSourceFromHBitmap(hBitmap, IntPtr.Zero, Int32Rect.Empty,
                                BitmapSizeOptions.FromEmptyOptions)
                            ExtensionsIcons.Add(fileinfo.Extension, iconSource)
                            Return iconSource
                        Finally
                            DeleteObject(hBitmap)
                        End Try
                    End Using
                End Using
            Catch ex As Exception
                ex.ExcepcionSilenciosa()
                Return Nothing
            End Try
        Else
            ' With no file to read, an empty temp file with the same extension is created so the
            ' shell can supply the type's icon. The recursive call takes the existing-file branch
            ' and fills the cache.
            Dim TempFile = TempDirectory.GetTempFile(fileinfo.Extension)
            TempFile.CreateIfNotExists()
            Dim ret = ToImageSource(TempFile)
            TempFile.Delete()
            Return ret
        End If
    End Function

    <Runtime.CompilerServices.Extension()>
    Public Function ToBitmapImage(File As FileInfo) As BitmapImage
        Dim bitmap As New BitmapImage()
        bitmap.BeginInit()
        Using stream As New FileStream(File.ToString, FileMode.Open, FileAccess.Read)
            ' OnLoad reads the whole stream during EndInit, so the file can be closed when the
            ' Using ends without blanking the image. Freeze then makes the bitmap usable from
            ' other threads.
            bitmap.CacheOption = BitmapCacheOption.OnLoad
            bitmap.StreamSource = stream
            bitmap.EndInit()
        End Using
        bitmap.Freeze()
        Return bitmap
    End Function

    <Runtime.CompilerServices.Extension()>
    Public Sub CopyFullPath(file As FileInfo)
        SystemClipboard.Copy(file.FullName)
    End Sub

    <Runtime.CompilerServices.Extension()>
    Public Sub CopyFileName(file As FileInfo)
        SystemClipboard.Copy(file.Name)
    End Sub

    <Runtime.CompilerServices.Extension()>
    Public Sub CopyDirectoryPath(file As FileInfo)
        SystemClipboard.Copy(file.Directory.FullName)
    End Sub
End Module
