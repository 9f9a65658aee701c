' Authentication modes; None is value 0, followed by Windows, Sydadex and Google.
Imports Sydadex.Sql

Public Enum SydadexAuthenticationMode
    None
    Windows
    Sydadex
    Google
End Enum
