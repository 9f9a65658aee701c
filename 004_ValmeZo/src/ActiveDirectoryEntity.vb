' Base for directory users and groups that wraps a DirectoryEntry and copies its path when
' constructed.
#Region "CustomADUser"
Public MustInherit Class ActiveDirectoryEntity
    Implements IUserBase

    ''' <summary>
    ''' Represents an Active Directory Entry object.
    ''' </summary>
    Public DirEntry As DirectoryServices.DirectoryEntry
    Public Property Path As String

    Public MustOverride Property Name As String Implements IUserBase.Name

    Public Function EsGrupo() As Boolean
        ' Any schema class other than "user", compared in lower case, counts as a group.
        Return DirEntry.SchemaClassName.ToLower <> "user"
    End Function

    Protected Sub New(de As DirectoryServices.DirectoryEntry)
        DirEntry = de
        Me.Path = de.Path
    End Sub

End Class
#End Region
