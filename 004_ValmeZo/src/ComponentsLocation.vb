''' <summary>
''' Points to a component group either by absolute URI or by file, where the file is given directly
''' or as a path resolved against BaseDirectory. Group is computed again on each read from whichever
''' source is set. AllReferences walks the References of each group recursively and yields nested
''' references before the location itself, so AllGroups lists dependencies ahead of the groups that
''' reference them.
''' </summary>
Public Class ComponentsLocation
    Implements Sql.IBaseDirectory

    Public Property BaseDirectory As Sql.GenericPathString Implements Sql.IBaseDirectory.BaseDirectory
    Public Property Path As String
    Public Property Uri As Uri
    Private _File As IO.FileInfo

    Public Sub New(path As String)
        ' A string that parses as an absolute URI becomes Uri; anything else is kept as a path for
        ' File to resolve.
        If path.IsValidAbsoluteUri Then
            Me.Uri = path.ToAbsoluteUri
        Else
            Me.Path = path
        End If
    End Sub

    Public Sub New(ByVal file As IO.FileInfo)
        Me.File = file
    End Sub

    Public Sub New(uri As Uri)
        Me.Uri = uri
    End Sub

    Public Property [File] As IO.FileInfo
        Get
            ' An explicitly set file takes precedence over Path; with neither set, File is
            ' Nothing.
            If Me._File IsNot Nothing Then
                Return Me._File
            Else
                Dim path = Me.Path
                Return If(path Is Nothing, Nothing, path.ToFileInfo(Me.BaseDirectory))
            End If
        End Get
        Set(value As IO.FileInfo)
            Me._File = value
        End Set
    End Property

    Private ReadOnly Property Group As CmlComponentGroup
        Get
            ' Uri wins over File when both are set.
            Return If(Me.Uri IsNot Nothing, Me.Uri.CmlComponentGroup, Me.File?.CmlComponentGroup)
        End Get
    End Property

    Public ReadOnly Property AllGroups As IEnumerable(Of CmlComponentGroup)
        Get
            Return Me.AllReferences.Select(Function(ref) ref.Group)
        End Get
    End Property

    Public ReadOnly Property References As IEnumerable(Of ComponentsLocation)
        Get
            Return Me.Group.References.EmptyIfNull
        End Get
    End Property

    Public ReadOnly Iterator Property AllReferences As IEnumerable(Of ComponentsLocation)
        Get
            For Each ref In Me.References.EmptyIfNull
                For Each sub_ref In ref.AllReferences
                    Yield sub_ref
                Next
            Next
            Yield Me
        End Get
    End Property
End Class
