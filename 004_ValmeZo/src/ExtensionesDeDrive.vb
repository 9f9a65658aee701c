''' <summary>
''' Picks a drive's active credentials: its default credentials when UseDefaultCredentials is set,
''' otherwise its own configured ones.
''' </summary>
Public Module ExtensionesDeDrive

    <System.Runtime.CompilerServices.Extension>
    Public Function CurrentCredentials(drive As IDrive) As IDriveCredentials
        Return If(
            drive.UseDefaultCredentials,
            drive.DefaultCredentials,
            drive.Credentials
        )
    End Function
End Module
