Imports Sydadex.Sql

''' <summary>
''' File published by a server (catalogs, reports).
''' </summary>
Public Interface IFileDefinition
    Property Name As String
    Property Guid As String
    Property FileName As String
    Property Location As IReadableFileLocation
    ''' <summary>
    ''' PathName, FullPath, NameWithoutOrderString, IsReadOnly and AllowDelete have no setter here,
    ''' so code holding an IFileDefinition can only change it through Name, Guid, FileName and
    ''' Location.
    ''' </summary>
    ReadOnly Property PathName As String
    ReadOnly Property FullPath As String
    ReadOnly Property NameWithoutOrderString As String
    ReadOnly Property IsReadOnly As Boolean
    ReadOnly Property AllowDelete As Boolean
End Interface
