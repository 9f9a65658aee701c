' Describes a calendar event, identified by Calendar and Id, with a required start time.
Imports ValmeZo
Imports System.Text.Json.Serialization

Namespace Global.Sydadex.API.Calendas
Public Class [Event]
    Public Property Calendar As String
    Public Property Id As String

    Public Property Name As String


    Public Property TimeZone As String


    Public Property StartDate As DateTimeOffset


    ''' <summary>
    ''' EndDate and Duration are both nullable and not linked here, so either one can be missing on
    ''' its own.
    ''' </summary>
    Public Property EndDate As Nullable(Of DateTimeOffset)


    Public Property Duration As Nullable(Of Decimal)


    Public Property Status As String


    Public Property IssueUrl As String


    Public Property Content As String


    Public Property ContentType As String

End Class
End Namespace
