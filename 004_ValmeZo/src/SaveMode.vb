''' <summary>
''' In Local, Server you can choose where the file will be saved
''' </summary>
Public Enum SaveMode
    ''' <summary>
    ''' Save the file at the source path
    ''' </summary>
    Local

    ''' <summary>
    ''' To Save the file has to select the destination path
    ''' </summary>
    Server

End Enum
