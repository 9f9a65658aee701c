' Three directory location drives, numbered 0 to 2 in declared order.
Namespace Paneles
    Public Enum PanelDirectoryLocationDrives

        AmazonS3
        GitHub
        Local

    End Enum
End Namespace
