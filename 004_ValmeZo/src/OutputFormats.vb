#If DATA Then

''' <summary>
''' Output formats of the data
''' </summary>
Public Enum OutputFormats
    ''' <summary>
    ''' Values are explicit, and None at 0 is the value of an unset field.
    ''' </summary>
    None = 0
    Json = 1
    Xml = 2
    Dataset = 3
End Enum
#End If
