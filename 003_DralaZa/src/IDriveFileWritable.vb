Imports ValmeZo

''' <summary>
''' A drive that reads and writes its files itself, keeping the version (SHA) each file location
''' carries: a GitHub repository branch.
''' </summary>
Public Interface IDriveFileWritable

    Sub WriteBytes(fileLocation As GitHubFileLocation, content As Byte())
    Sub WriteText(fileLocation As GitHubFileLocation, content As String)
    Function ReadAllBytes(location As GitHubFileLocation) As Byte()
    Function GetLocationSha(location As IRelativePathLocation) As String

End Interface
