' A Calendas token string serialized as XML under SDL name CALENDAS TOKEN.
Imports Sydadex.Sql

<SDL("CALENDAS TOKEN", SerializationModes.XML)>
Public Interface ICalendasToken
    Property Token As String
End Interface
