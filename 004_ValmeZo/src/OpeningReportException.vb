' Wraps a failure to open a report. The message is always one fixed localized text, and the
' additional info holds the serialized report definition for diagnosis.
Imports Sydadex.Sql
Public Class OpeningReportException
    Inherits SydadexException
    Private ReadOnly ReportDefinition As ReportDefinition
    Public Sub New(def As ReportDefinition, ex As Exception)
        MyBase.New(ex, True)
        Me.ReportDefinition = def
    End Sub

    Public Overrides ReadOnly Property Message As String
        Get
            Return Language.Literals.AnUnexpectedProblemOccurredWhileTryingToOpenTheReport
        End Get
    End Property

    Public Overrides ReadOnly Property AdditionalInfo As String
        Get
            Return ReportDefinition.TrySydadexSerialize
        End Get
    End Property
End Class
