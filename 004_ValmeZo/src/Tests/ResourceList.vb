' Keeps a project's resources index file in step with the resources embedded in an assembly.
' Entries pairs each resource name from ResourceBuilder with the one file under the Resources
' folder whose normalized path matches it. AssertIsUpdated writes the index through Save when the
' file is missing or its serialized entries differ from the builder's, and Save then always
' throws.
Imports ValmeZo.Language
Imports Sydadex.Sql

Namespace Tests
Friend Class ResourceList
    Private ReadOnly DirectoryProject As IO.DirectoryInfo
    Public ReadOnly ResourceBuilder As ResourceBuilder

    Public Sub New(directoryProject As IO.DirectoryInfo, assembly As Reflection.Assembly)
        Me.DirectoryProject = directoryProject
        Me.ResourceBuilder = New ResourceBuilder(assembly)
    End Sub

    Public ReadOnly Property ResourcesDirectory As IO.DirectoryInfo
        Get
            Return DirectoryProject.CombineDirectory("Resources")
        End Get
    End Property

    Public Function ResourceFiles() As IEnumerable(Of IO.FileInfo)
        Return Entries.Select(Function(e) ResourcesDirectory.Combine(e.Path))
    End Function

    Private Function ToResourceName(file As IO.FileInfo) As String
        ' Lowercases the path, turns backslashes into slashes and spaces into %20, so Resources\My
        ' File.txt becomes resources/my%20file.txt.
        Return DirectoryProject.RelativePath(file).ToLower().Replace("\", "/").Replace(" ", "%20")
    End Function
    Public ReadOnly Property EntriesFile As IO.FileInfo
        Get
            Return DirectoryProject.Combine("resources/resources.dic")
        End Get
    End Property
    Public Sub Save()
        EntriesFile.WriteText(Entries.SydadexSerialize)
        ' Runs even after a successful write, so every caller of Save, AssertIsUpdated included,
        ' stops here.
        Throw New SydadexException(Literals.RecompileRequiredToIncorporateChanges & Me.ResourceBuilder.Assembly.GetName.Name)
    End Sub
    Public Sub AssertIsUpdated()
        If Not EntriesFile.Exists Then Save() : Return
        If ResourceBuilder.Entries.SydadexSerialize <> Entries.SydadexSerialize Then
            Save()
        End If
    End Sub

    Public Iterator Function Entries() As IEnumerable(Of ResourceEntry)
        For Each resourceName In ResourceBuilder.ResourcesNames
            ' SingleOrDefault throws when two files map to one name; no match yields Nothing.
            Dim resourceFile = ResourcesDirectory.GetFilesAllDirectories("*.*").Where(
                Function(f) ToResourceName(f) = resourceName).SingleOrDefault

            If resourceFile Is Nothing Then Throw New SydadexException(Literals.FileNotFoundOfColon & resourceName)

            Yield New ResourceEntry() With {
                .ResourceName = resourceName,
                .Path = ResourcesDirectory.RelativePath(resourceFile)
            }
        Next
    End Function

End Class
End Namespace
