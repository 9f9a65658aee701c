''' <summary>
''' Abstract base for a file or directory node on a server, built either from a directory location,
''' which sets only Name, or from a readable file location, which sets Location and FileName. Parent
''' links chain nodes into slash-separated FullPath values. Whether the node may be written or
''' deleted depends on whether its location also implements IFileLocation, and reading and deleting
''' are delegated to that location.
''' </summary>
Public MustInherit Class ServerFileDefinition
    Implements IFileDefinition

    Public Property Name As String Implements IFileDefinition.Name

    Public Property Guid As String Implements IFileDefinition.Guid

    Public Property FileName As String Implements IFileDefinition.FileName

    Public Property Location As IReadableFileLocation Implements IFileDefinition.Location

    Public ReadOnly Property PathName As String Implements IFileDefinition.PathName
        Get
            ' Directories are identified by Name and files by FileName, so both must be set for
            ' the matching kind of node.
            Return If(Me.IsDirectory, Me.Name, Me.FileName)
        End Get
    End Property

    Public ReadOnly Property FullPath As String Implements IFileDefinition.FullPath
        Get
            ' Recurses up the Parent chain, and a parent with an empty PathName acts as a root:
            ' with parents "" then "docs" and file "a.txt" the result is "docs/a.txt".
            Return If(Me.Parent Is Nothing OrElse Me.Parent.PathName.IsNullOrEmpty, Me.PathName, Me.Parent.FullPath & "/" & Me.PathName)
        End Get
    End Property

    Public ReadOnly Property NameWithoutOrderString As String Implements IFileDefinition.NameWithoutOrderString
        Get
            Return Me.Name?.QuitarNomenclaturaDeOrden
        End Get
    End Property
    Public Overridable ReadOnly Property IsReadOnly As Boolean Implements IFileDefinition.IsReadOnly
        Get
            ' A location that is only readable counts as read-only, and AllowDelete below is the
            ' exact inverse for writable locations.
            Return If(TypeOf Me.Location Is IFileLocation, CType(Me.Location, IFileLocation).IsReadOnly, True)
        End Get
    End Property

    Public Overridable ReadOnly Property AllowDelete As Boolean Implements IFileDefinition.AllowDelete
        Get
            Return If(TypeOf Me.Location Is IFileLocation, Not CType(Me.Location, IFileLocation).IsReadOnly, False)
        End Get
    End Property


    Public Property Parent As ServerFileDefinition

    Sub New()

    End Sub
    Sub New(dir As IDirectoryLocation)
        Me.Name = dir.DirectoryName
    End Sub
    Sub New(file As IReadableFileLocation)
        Me.Location = file
        Me.FileName = file.FileName
    End Sub
    Sub New(file As IReadableFileLocation, directory As IDirectoryLocation)
        Me.New(file)
    End Sub

    Public Function ReadAllText() As String
        ' Requires Location, which only the file constructors set.
        Return Me.Location.ReadAllText
    End Function
    Public Overridable Sub Delete()
        ' Only IFileLocation instances are deleted; for a location that is merely readable this
        ' does nothing.
        If TypeOf (Me.Location) Is IFileLocation Then Me.Location.Delete()
    End Sub

End Class
