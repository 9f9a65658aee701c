' Wraps a file whose contents deserialize into an ICommonCatalog. The catalog is loaded and
' initialized on the first read of Catalog. The last deserialization error is kept and can be read
' through DeserializationException.
Imports ValmeZo
Imports Sydadex.Sql

Public Class CatalogFile

    Public Sub New(file As IO.FileInfo)
        _File = file
    End Sub

#Region "Instancia interna"
    'Es un archivo con estructura mas compleja, que representa un scriptpack, package, entre otras cosas

    Private _File As IO.FileInfo

    Private _Catalog As ICommonCatalog

    Private _DeserializationException As Exception

#End Region

#Region "Propiedades"

    Public ReadOnly Property File As IO.FileInfo
        Get
            Return _File
        End Get
    End Property

    Public ReadOnly Property Catalog As ICommonCatalog
        Get
            ' When deserialization fails or yields Nothing, _Catalog stays empty, so each later
            ' read tries again. A success is cached and clears the stored error.
            If _Catalog Is Nothing Then
                Try
                    _Catalog = File.SydadexDeserialize(Of ICommonCatalog)
                    _Catalog?.InitializeCatalog()
                    _DeserializationException = Nothing
                Catch ex As Exception
                    ' The exception is recorded and passed to ExcepcionSilenciosa instead of
                    ' propagating, so Catalog returns Nothing on failure.
                    _DeserializationException = ex
                    ex.ExcepcionSilenciosa
                End Try
            End If
            Return _Catalog
        End Get
    End Property

    'Agrego la propiedad para solamente depurar errores 
    Public ReadOnly Property DeserializationException As Exception
        Get
            Return _DeserializationException
        End Get
    End Property

#End Region

End Class
