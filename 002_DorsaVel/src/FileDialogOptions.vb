' Holds shared settings for a Win32 file dialog of type T and copies them onto it.
Imports System.IO
Imports System.Windows.Media.Converters
Imports ValmeZo
Imports Sydadex.Sql
Imports Microsoft.Win32

Public MustInherit Class FileDialogOptions(Of T As Microsoft.Win32.FileDialog)
    Public Property Title As String
    Public Property InitialDirectory As DirectoryInfo
    Public Property DefaultExtension As FileExtensions?
    Public Property Extensions As IEnumerable(Of FileExtensions)

    ''' <summary>
    ''' Candidates in priority order: the explicit DefaultExtension, then the first listed
    ''' extension, passed to FirstNotNull.
    ''' </summary>
    Friend Function CoalesceDefaultExtension() As FileExtensions?
        Return {DefaultExtension,
                Extensions?.FirstOrDefault
                }.FirstNotNull
    End Function

    ''' <summary>
    ''' Null-conditional reads leave InitialDirectory, Filter and DefaultExt as Nothing when the
    ''' matching option is unset; Overridable so derived options can set more properties.
    ''' </summary>
    Friend Overridable Sub ApplyToDialog(dialog As T)
        dialog.Title = Title
        dialog.InitialDirectory = InitialDirectory?.FullName
        dialog.Filter = Extensions?.ToFilter
        dialog.DefaultExt = CoalesceDefaultExtension()?.DefaultExtension
    End Sub

End Class
