Imports Sydadex.Sql
Imports System.IO

''' <summary>
''' These tool paths are loaded from the per-machine environment file.
''' </summary>
<SDL("DEPLOY ENVIRONMENT")>
Public Class DeployEnvironment
    Public Property Msbuild As FileInfo
    Public Property VsTest As FileInfo
    Public Property CorFlags As FileInfo
    Public Property Signtool As FileInfo
    Public Property WixCandle As FileInfo
    Public Property WixLight As FileInfo
    Public Property Nuget As FileInfo
    Public Property Squirrel As FileInfo
    Public Property NugetConfig As FileInfo
    Public Property TestResultsDirectory As DirectoryInfo
    Public Property DeployDatabase As IDataSource

    ''' <summary>
    ''' Dotnet and Npm are not read from that file; they are fixed paths and cannot differ per
    ''' machine.
    ''' </summary>
    ReadOnly Property Dotnet As FileInfo
        Get
            If Not System.OperatingSystem.IsWindows Then Return OnPath("dotnet")
            Return Sydadex.Sql.Directories.ProgramFiles.Combine("dotnet/dotnet.exe")
        End Get
    End Property

    ReadOnly Property Npm As FileInfo
        Get
            If Not System.OperatingSystem.IsWindows Then Return OnPath("npm")
            Return "C:\Program Files\nodejs\npm.cmd".ToFileInfo(Nothing)
        End Get
    End Property

    ''' <summary>
    ''' Outside Windows the tools are not installed in fixed folders: the first program of the name
    ''' in the folders of PATH (the name in the current folder when none has it).
    ''' </summary>
    Private Shared Function OnPath(name As String) As FileInfo
        For Each folder As String In If(System.Environment.GetEnvironmentVariable("PATH"), String.Empty).Split(Path.PathSeparator, StringSplitOptions.RemoveEmptyEntries)
            Dim candidate As New FileInfo(Path.Combine(folder, name))
            If candidate.Exists Then Return candidate
        Next
        Return New FileInfo(name)
    End Function
End Class
