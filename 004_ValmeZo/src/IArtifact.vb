Imports Sydadex.Sql

''' <summary>
''' Element of a dashboard (reports, folders).
''' </summary>
Public Interface IArtifact
    Inherits IArtifactBase
    Property Dashboard As Dashboard
End Interface
