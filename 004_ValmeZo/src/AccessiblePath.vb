' Builds a tree of path segments in which each node knows its parent and whether it or any child
' below it is allowed. Assigning Items re-links every child's Parent and recomputes
' IsAnySubPartAllowed, so children should be replaced through Items or SubParts rather than by
' changing the list in place. AddSubParts walks or creates one node per segment, and
' CreateFileLocations maps the file nodes below this one to drive locations.
Imports Sydadex.Sql

<SDL(NameOf(AccessiblePath))>
Public Class AccessiblePath
    Implements IContainer(Of AccessiblePath)

    Public Property Path As String
    Public Property IsFile As Boolean
    Public Property IsAllowed As Boolean

    Public Property Items As IEnumerable(Of AccessiblePath) Implements IContainer(Of AccessiblePath).Items
        Get
            Return _SubParts
        End Get
        Set(value As IEnumerable(Of AccessiblePath))
            _IsAnySubPartAllowed = False
            If value IsNot Nothing Then
                For Each s In value
                    s._Parent = Me
                    ' The flag is a snapshot taken when Items is assigned. A later change to a
                    ' child's IsAllowed or to its descendants does not reach this node.
                    If s.IsAllowed Or s.IsAnySubPartAllowed Then _IsAnySubPartAllowed = True
                Next
            End If
            _SubParts = value
        End Set
    End Property
    Private _SubParts As IEnumerable(Of AccessiblePath)

    ''' <summary>
    ''' Old name of Items, the folders and files under this one.
    ''' </summary>
    <NoSerialize>
    Public Property SubParts As IEnumerable(Of AccessiblePath)
        Get
            Return Items
        End Get
        Set(value As IEnumerable(Of AccessiblePath))
            Items = value
        End Set
    End Property

    Public ReadOnly Property IsAnySubPartAllowed As Boolean
        Get
            Return _IsAnySubPartAllowed
        End Get
    End Property
    Private _IsAnySubPartAllowed As Boolean

    <NoSerialize>
    Public ReadOnly Property Parent As AccessiblePath
        Get
            Return _Parent
        End Get
    End Property
    Private _Parent As AccessiblePath

    Public Function FullPath() As String
        ' A parent with an empty Path is left out of the joined path. With root "", child "docs"
        ' and grandchild "x.txt", the result is "docs/x.txt", not "/docs/x.txt".
        If Parent Is Nothing OrElse Parent.Path.IsNullOrEmpty Then Return Me.Path
        Return Parent.FullPath & "/" & Me.Path
    End Function
    Public Sub AddSubParts(paths As IEnumerable(Of String), fileList As IEnumerable(Of String))
        If paths.IsNullOrEmpty Then Exit Sub
        Dim subPart = Me.Items.EmptyIfNull.FirstOrDefault(Function(p) p.Path = paths.First)
        If subPart Is Nothing Then
            subPart = New AccessiblePath With {
                .Path = paths.First,
                .IsAllowed = True
                }
            ' Reassigning through Items gives the new node its Parent and refreshes the allowed
            ' flag, and keeps siblings sorted by Path.
            Items =
                Me.Items.EmptyIfNull.Concat({subPart}).
                OrderBy(Function(p) p.Path).
                ToList
            ' This must come after the Items assignment, because FullPath needs Parent. Nodes that
            ' already exist keep their IsFile value.
            subPart.IsFile = fileList.Contains(subPart.FullPath)
        End If

        ' Each level consumes one segment, and the recursion stops when none remain. {"a","b"}
        ' yields a, then a/b.
        subPart.AddSubParts(paths.Skip(1), fileList)
    End Sub

    Public Function CreateFileLocations(drive As IDrive) As IEnumerable(Of IFileLocation)
        Return Items.
                AllFiles.
                Select(Function([file]) drive.CreateFileLocation([file].FullPath)).
                ToList
    End Function

    Public Overrides Function ToString() As String
        Return Me.FullPath
    End Function

End Class
