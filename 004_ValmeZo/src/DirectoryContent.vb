Imports System.IO
Imports Sydadex.Sql

''' <summary>
''' What an installation directory holds: each file with its version and hash, and a description
''' (product and version). Written, signed, as "name.files" beside the program, to check the
''' installation later.
''' </summary>
Public Class DirectoryContent

    Public Sub New()
    End Sub

    ''' <summary>
    ''' The files of the directory and its sub-directories as they are now (symbol files and
    ''' content files left out), by relative path.
    ''' </summary>
    Public Sub New(directory As DirectoryInfo)
        If directory Is Nothing OrElse Not directory.Exists Then Return
        Me.Files = directory.GetFiles("*", SearchOption.AllDirectories).
            Where(Function(f) Not f.Extension.Equals(".pdb", StringComparison.OrdinalIgnoreCase) AndAlso Not f.Extension.Equals(".files", StringComparison.OrdinalIgnoreCase)).
            OrderBy(Function(f) f.FullName, StringComparer.OrdinalIgnoreCase).
            Select(Function(f) New FileHash(directory, f)).ToList()
    End Sub

    Public Property Description As String

    Public Property Files As New List(Of FileHash)

End Class
