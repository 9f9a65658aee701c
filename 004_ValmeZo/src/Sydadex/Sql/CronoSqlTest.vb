Imports System.IO
Namespace Global.Sydadex.Sql
    ''' <summary>
    ''' Base of the test classes: finds the repository the tests run from.
    ''' </summary>
    Public MustInherit Class CronoSqlTest

        ''' <summary>
        ''' The nearest folder above the running tests (or the current folder) that holds .git.
        ''' </summary>
        Public Shared ReadOnly Property GitDirectory As DirectoryInfo
            Get
                For Each start In {AppContext.BaseDirectory, Directory.GetCurrentDirectory}
                    Dim d = New DirectoryInfo(start)
                    While d IsNot Nothing
                        If Directory.Exists(Path.Combine(d.FullName, ".git")) OrElse File.Exists(Path.Combine(d.FullName, ".git")) Then Return d
                        d = d.Parent
                    End While
                Next
                Return New DirectoryInfo(Directory.GetCurrentDirectory)
            End Get
        End Property
    End Class
End Namespace
