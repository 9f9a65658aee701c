Imports Sydadex.Sql

''' <summary>
''' Guid and Name are the identity IArtifact builds on beneath its Dashboard.
''' </summary>
Public Interface IArtifactBase
    Property Guid As String
    Property Name As String
End Interface
