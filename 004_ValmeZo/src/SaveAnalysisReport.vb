''' <summary>
''' Holds a report's path, name and content as plain settable ISaveAnalysisReport properties.
''' </summary>
Public Class SaveAnalysisReport
    Implements ISaveAnalysisReport

    Public Property Path As String Implements ISaveAnalysisReport.Path
    Public Property Name As String Implements ISaveAnalysisReport.Name
    Public Property Report As String Implements ISaveAnalysisReport.Report

End Class
