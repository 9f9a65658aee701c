Namespace Controls
''' <summary>
''' Edits an Amazon S3 directory location in place: bucket name, region and path inside the bucket.
''' </summary>
Public Class DirectorioS3Selector
    Inherits SelectorConCampos

    ''' <summary>
    ''' DirectoryLocation is typed Object, so any location object is accepted; the change handler
    ''' passes it straight on as the data context of the fields.
    ''' </summary>
    Public Shared ReadOnly DirectoryLocationProperty As DependencyProperty = DependencyProperty.Register("DirectoryLocation", GetType(Object), GetType(DirectorioS3Selector), New FrameworkPropertyMetadata(Nothing, AddressOf OnDirectoryLocationChanged))

    Public Sub New()
        ' Each field's second argument is a property path read against DirectoryLocation once it
        ' becomes the fields' DataContext; bucket name and region sit one level down, under
        ' Bucket.
        AgregarCampo("Bucket", "Bucket.BucketName")
        AgregarCampo("Region", "Bucket.Region")
        AgregarCampo("Path", "Path")
    End Sub

    Public Property DirectoryLocation As Object
        Get
            Return GetValue(DirectoryLocationProperty)
        End Get
        Set(value As Object)
            SetValue(DirectoryLocationProperty, value)
        End Set
    End Property

    Private Shared Sub OnDirectoryLocationChanged(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
        ' The new location goes to Campos rather than to this control's own DataContext.
        DirectCast(d, DirectorioS3Selector).Campos.DataContext = e.NewValue
    End Sub
End Class
End Namespace
