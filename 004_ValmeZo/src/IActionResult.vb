' XML-serialized action result with a time, two messages and a nullable exception flag.
Imports Sydadex.Sql

<SDL("RESULT", SerializationModes.XML)>
Public Interface IActionResult
    Property Datetime As Date
    Property InfoMessage As String
    Property Message As String
    Property IsException As Boolean?
End Interface
