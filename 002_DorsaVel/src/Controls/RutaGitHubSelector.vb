Namespace Controls
''' <summary>
''' Edits a GitHub directory location in place: repository owner, name, branch and path in the repository.
''' </summary>
Public Class RutaGitHubSelector
    Inherits SelectorConCampos

    ''' <summary>
    ''' Not two-way: the fields edit the object's own properties, so only the object reference is
    ''' passed down, and each change replaces the fields' DataContext.
    ''' </summary>
    Public Shared ReadOnly GitHubLocationProperty As DependencyProperty = DependencyProperty.Register("GitHubLocation", GetType(Object), GetType(RutaGitHubSelector), New FrameworkPropertyMetadata(Nothing, AddressOf OnGitHubLocationChanged))

    Public Sub New()
        ' Field paths are resolved on the edited object: "GitHub.RepositoryOwner" reads the owner
        ' from its GitHub member, while "Path" is a member of the location itself.
        AgregarCampo("Owner", "GitHub.RepositoryOwner")
        AgregarCampo("Repository", "GitHub.RepositoryName")
        AgregarCampo("Branch", "GitHub.Branch")
        AgregarCampo("Path", "Path")
    End Sub

    Public Property GitHubLocation As Object
        Get
            Return GetValue(GitHubLocationProperty)
        End Get
        Set(value As Object)
            SetValue(GitHubLocationProperty, value)
        End Set
    End Property

    Private Shared Sub OnGitHubLocationChanged(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
        ' A Nothing location leaves the fields bound to nothing.
        DirectCast(d, RutaGitHubSelector).Campos.DataContext = e.NewValue
    End Sub
End Class
End Namespace
