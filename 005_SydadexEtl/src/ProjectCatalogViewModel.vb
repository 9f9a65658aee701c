' Wraps one catalog file location for display and loads the catalog on demand. ReadCatalog clears
' the old result, marks loading, deserializes the file, keeps either the catalog or the exception,
' and then marks the catalog as read. It raises property changes before and after the load, so
' Icon can show a loading, open-book or error image.
Imports ValmeZo
Imports ValmeZo.Model
Imports DorsaVel
Imports System.Windows
Public Class ProjectCatalogViewModel
    Inherits NotifyPropertyChanged
    Public ReadOnly Property Location As FileLocation
    Public ReadOnly Property Catalog As ICommonCatalog
    Public ReadOnly Property DeserializationException As Exception

    Public ReadOnly Property Localizator As String
        Get
            Return Location.Localizator
        End Get
    End Property

#Region "Presentación"

    Public ReadOnly Property Icon As Media.Imaging.BitmapImage
        Get
            ' Checked in this order: loading, then catalog, then error. Before the first read none
            ' of them applies, so no icon is shown.
            If IsLoading Then
                Return Recursos.BitmapImage("/Resources/img/loading4.gif")
            ElseIf Catalog IsNot Nothing Then
                Return Recursos.BitmapImage("/Resources/img/16x16/book_open.png")
            ElseIf DeserializationException IsNot Nothing Then
                Return Recursos.BitmapImage("/Resources/img/16x16/error.png")
            End If
            Return Nothing
        End Get
    End Property


#End Region

    Public ReadOnly Property IsReaded As Boolean
    Private Property IsLoading As Boolean

    Sub New(catalogLocation As FileLocation)
        Me._Location = catalogLocation
    End Sub
    Sub New(catalogLocation As FileLocation, catalog As ICommonCatalog)
        Me._Location = catalogLocation
        Me._Catalog = catalog
    End Sub

    Public Sub ReadCatalog()
        _Catalog = Nothing
        _DeserializationException = Nothing
        IsLoading = True
        ' Changes are raised through the application dispatcher so bound controls see the loading
        ' state, and this is skipped when no application is running.
        SydadexApplication.Current?.Dispatcher.Invoke(Sub() Me.RaisePropertyChanged())
        Try
            Me._Catalog = Me.Location.SydadexDeserialize(Of ICommonCatalog)()
            Me._DeserializationException = Nothing
        Catch ex As Exception
            ' The exception is kept rather than thrown, the catalog stays Nothing, and Icon then
            ' shows the error image.
            Me._DeserializationException = ex
        End Try
        IsLoading = False
        _IsReaded = True
        SydadexApplication.Current?.Dispatcher.Invoke(Sub() Me.RaisePropertyChanged())
    End Sub
End Class
