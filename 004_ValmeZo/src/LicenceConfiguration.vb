' Caches the licence read from the licence file in a shared field and exposes it only when it
' carries a key. Saving writes the serialized, signed licence and deleting removes the file. Both
' clear the cache, so the next read of Licence reloads it from disk.
Imports Sydadex.Sql

Public MustInherit Class LicenceConfiguration : Implements Sydadex.Sql.IStatic

    Private Shared _Licence As Licence

    Public Shared ReadOnly Property Licence As Licence
        Get
            If _Licence Is Nothing Then
                _Licence = Files.Licence?.TrySydadexDeserialize(Of Licence)
            End If

            ' A cached licence without a key stays cached but is reported as Nothing.
            If _Licence?.LicenceKey IsNot Nothing Then
                Return _Licence
            Else
                Return Nothing
            End If
        End Get
    End Property

    Public Shared Sub DeleteLicence()
        Files.Licence.DeleteIfExists
        _Licence = Nothing
    End Sub

    Public Shared Sub SaveLicence(value As Licence)
        If value Is Nothing Then
            DeleteLicence()
        Else
            Try
                Files.Licence.CreateOrUpdate(value.SydadexSerialize.SqlSigned)
                IO.File.SetLastWriteTime(Files.Licence.FullName, Date.Now)
            Catch ex As Exception
                ex.ExcepcionSilenciosa
            End Try
        End If

        ' Cleared even when the write fails, so the next read reflects whatever the file actually
        ' holds.
        _Licence = Nothing

    End Sub

End Class
