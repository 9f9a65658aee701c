Imports ValmeZo

Namespace Global.Sydadex.Sql

    ''' <summary>
    ''' The log row of one web request: who asked for what, when, how long it took and how it was
    ''' answered.
    ''' </summary>
    <TableName("Requests", GetType(LogDatabase))>
    Public Interface IRequestEntity

        Property IdRequest As Long
        Property Host As String
        Property Path As String
        Property StartTime As Date
        Property EndTime As Date
        Property MsDuration As Integer
        Property AuthenticationMode As String
        Property Username As String
        Property StatusCode As Integer
        Property RemoteIP As String

    End Interface

End Namespace
