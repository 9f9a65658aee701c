Imports Sydadex.Sql

''' <summary>
''' Being an IContainer(Of IReportDefinition), a definition can hold further report definitions
''' beneath it.
''' </summary>
<SDL("REPORT DEFINITION")>
Public Interface IReportDefinition
    Inherits IFileDefinition, IContainer(Of IReportDefinition)
    Property SaveUrl As Uri
    Property DeleteUrl As Uri
    Function ReadDocument() As Dashboard
End Interface
