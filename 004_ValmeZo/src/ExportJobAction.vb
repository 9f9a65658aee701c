Imports System.IO

''' <summary>
''' Exports every query of its source to a CSV file (named after the query) in OutputDirectory.
''' </summary>
<Sql.SDL("EXPORT JOB")>
<Sql.CategoryAttribute("Bulk")>
Public Class ExportJobAction
    Inherits EngineAction

    Public Property Name As String

    Public Property Description As String

    Public Property Source As ExportSource = New ExportSource

    Public Property OutputDirectory As DirectoryInfo

    Public Property Separator As Char = ","c

    ''' <summary>
    ''' Each query runs through q.Table(Source) and is written to its own CSV file in turn, and its
    ''' row count is logged; a missing OutputDirectory stops the action before any query runs.
    ''' </summary>
    Public Overrides Sub Invoke(engine As EngineContext)
        If OutputDirectory Is Nothing Then Throw New SydadexException(Language.Literals.TheDestinationFileOutputMustBeDefined)
        If Not OutputDirectory.Exists Then OutputDirectory.Create()
        For Each q In Source.AllQueries
            Dim dt = q.Table(Source)
            ' The file is named "<query name>.csv", and File.WriteAllText replaces any existing
            ' file with that name.
            Dim target = New FileInfo(Path.Combine(OutputDirectory.FullName, $"{q.Name}.csv"))
            File.WriteAllText(target.FullName, dt.ToCSV(Separator))
            Logger.WriteLine($"{q.Name}: {target.FullName} ({dt.Rows.Count})")
        Next
    End Sub

    Public Overrides Function ToString() As String
        ' An unnamed job falls back to the base type's text.
        Return If(Name, MyBase.ToString())
    End Function

End Class
