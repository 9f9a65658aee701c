''' <summary>
''' Contract for a project file object that exposes a settable file path.
''' </summary>
<Sql.SDL("PROJECT FILE", Sql.SerializationModes.Change)>
Public Interface IFile

    Property FilePath As String

End Interface
