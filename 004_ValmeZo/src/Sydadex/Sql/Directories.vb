Imports System.IO

Namespace Global.Sydadex.Sql

    ''' <summary>
    ''' The system's directories the product uses. A folder the system does not have gives Nothing.
    ''' </summary>
    Public MustInherit Class Directories
        Implements IStatic

        Protected Const ProductFolder As String = "Sydadex"

        Protected Shared Function SpecialFolder(folder As Environment.SpecialFolder) As DirectoryInfo
            Dim path = Environment.GetFolderPath(folder, Environment.SpecialFolderOption.DoNotVerify)
            Return If(String.IsNullOrEmpty(path), Nothing, New DirectoryInfo(path))
        End Function

        ''' <summary>
        ''' The sub-directory, created when it does not exist yet; Nothing when it cannot be.
        ''' </summary>
        Protected Shared Function Existing(parent As DirectoryInfo, ParamArray names() As String) As DirectoryInfo
            If parent Is Nothing Then Return Nothing
            Try
                Dim d = New DirectoryInfo(Path.Combine({parent.FullName}.Concat(names).ToArray()))
                If Not d.Exists Then d.Create()
                d.Refresh()
                Return d
            Catch ex As Exception When TypeOf ex Is IOException OrElse TypeOf ex Is UnauthorizedAccessException
                Return Nothing
            End Try
        End Function

        ''' <summary>
        ''' The product's folder in the temporary directory of the user.
        ''' </summary>
        Public Shared ReadOnly Property TempDirectory As DirectoryInfo
            Get
                Return Existing(New DirectoryInfo(Path.GetTempPath()), ProductFolder)
            End Get
        End Property

        Public Shared ReadOnly Property ProgramFiles As DirectoryInfo
            Get
                Return SpecialFolder(Environment.SpecialFolder.ProgramFiles)
            End Get
        End Property

        Public Shared ReadOnly Property LocalAppDataDirectory As DirectoryInfo
            Get
                Return SpecialFolder(Environment.SpecialFolder.LocalApplicationData)
            End Get
        End Property

        ''' <summary>
        ''' The data shared by every user of the machine.
        ''' </summary>
        Public Shared ReadOnly Property CommonApplicationData As DirectoryInfo
            Get
                Return SpecialFolder(Environment.SpecialFolder.CommonApplicationData)
            End Get
        End Property

        ''' <summary>
        ''' The directories of the PATH variable, in its order, that exist.
        ''' </summary>
        Public Shared ReadOnly Property DefaultDirectories As IEnumerable(Of DirectoryInfo)
            Get
                Dim paths = If(Environment.GetEnvironmentVariable("PATH"), String.Empty).Split(Path.PathSeparator, StringSplitOptions.RemoveEmptyEntries Or StringSplitOptions.TrimEntries)
                Dim result As New List(Of DirectoryInfo)
                For Each p In paths.Distinct(StringComparer.OrdinalIgnoreCase)
                    Try
                        Dim d As New DirectoryInfo(Environment.ExpandEnvironmentVariables(p.Trim(""""c)))
                        If d.Exists Then result.Add(d)
                    Catch ex As Exception When TypeOf ex Is ArgumentException OrElse TypeOf ex Is IOException OrElse TypeOf ex Is Security.SecurityException
                    End Try
                Next
                Return result
            End Get
        End Property

    End Class

End Namespace
