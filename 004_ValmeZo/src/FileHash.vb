Imports System.IO

''' <summary>
''' One file of a DirectoryContent: its path relative to the directory, its file version and the
''' MD5 hash of its bytes.
''' </summary>
Public Class FileHash

    Public Sub New()
    End Sub

    Public Sub New(directory As DirectoryInfo, file As FileInfo)
        Me.Name = Path.GetRelativePath(directory.FullName, file.FullName)
        Me.Version = file.FileVersion()
        Me.Hash = file.Md5Hash()
    End Sub

    Public Property Name As String
    Public Property Version As String
    Public Property Hash As String

    Public Overrides Function ToString() As String
        Return Name
    End Function

End Class
