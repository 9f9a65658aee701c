' Builds a Calendas project's address from its code and opens that address, or its calendar or
' event page, by appending a path segment and calling Start.
Imports System.Runtime.CompilerServices
Imports Sydadex.API

Partial Public Module ExtensionesCalendasAPI
  <Extension>
  Public Function ProjectUri(project As Sydadex.API.Calendas.HomeData_Projects) As Uri
    Return Uris.Calendas.
      CombineUrl($"{project.Code}")
  End Function
  <Extension>
  Public Sub OpenProjectUri(project As Sydadex.API.Calendas.HomeData_Projects)
    project.ProjectUri.Start
  End Sub

  <Extension>
  Public Sub OpenCalendarUri(project As Sydadex.API.Calendas.HomeData_Projects)
    ' Appends calendar to the address from ProjectUri, so both pages share the Uris.Calendas base
    ' and the project code.
    project.ProjectUri.
      CombineUrl("calendar").
      Start()
  End Sub
  <Extension>
  Public Sub OpenProjectEventUri(project As Sydadex.API.Calendas.HomeData_Projects, eventId As String)
    project.ProjectUri.
      CombineUrl($"event/{eventId}".NoTranslate).
      Start()
  End Sub

End Module
