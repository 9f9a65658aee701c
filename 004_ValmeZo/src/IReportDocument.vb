Imports Sydadex.Sql

''' <summary>
''' Report kept in a file of its own.
''' </summary>
Public Interface IReportDocument
    ReadOnly Property FileExtension As FileExtensions
End Interface
