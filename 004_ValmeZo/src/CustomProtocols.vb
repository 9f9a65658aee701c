''' <summary>
''' Two custom protocols named in lower case, s3 and github.
''' </summary>
Public Enum CustomProtocols
    s3
    github
End Enum
