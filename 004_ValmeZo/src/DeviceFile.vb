' Keeps a per-device identifier. Each new instance gets a generated Guid string, and Save
' serializes the instance into device.txt inside a Sydadex folder under common application data,
' then signs that file.
Imports Sydadex.Sql

<SDL("DEVICE")>
Public Class DeviceFile

    Private Const Filename = "device.txt"

    <NoSerialize>
    Public Shared ReadOnly Property File As IO.FileInfo
        Get
            Return Directories.CommonApplicationData?.CombineExistingDirectory("Sydadex").Combine(Filename)
        End Get
    End Property

    Public Property [Guid] As String = Maths.CreateGuid(12)

    Public Sub Save()
        ' File is Nothing when the common application data directory is unavailable, and Save then
        ' writes nothing.
        If File IsNot Nothing Then
            File.WriteText(Me.SydadexSerialize)
            File.Sign
        End If
    End Sub

End Class
