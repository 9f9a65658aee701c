''' <summary>
''' A subject area holding a list of files, each given only by path.
''' </summary>
<Sql.SDL("SUBJECT AREA")>
Public Class Subject
    Public Property Files As List(Of AntiguoFileDeSubject)

End Class

<Sql.SDL("SUBJECT FILE")>
Public Class AntiguoFileDeSubject

    Public Property FilePath As String

End Class
