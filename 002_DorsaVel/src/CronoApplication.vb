''' <summary>
''' The former name of SydadexApplication, kept for the callers that still use it.
''' </summary>
Public MustInherit Class CronoApplication
    Inherits SydadexApplication

End Class
