' Lets the user pick a registered job or register a new one from a job file. The choice is
' returned as a panel result, and newly registered jobs are written straight back to the jobs
' configuration.
Imports ValmeZo
Imports Sydadex.Sql
Imports ValmeZo.Language

Namespace Paneles
Partial Public Class PanelSelectRegisteredJob
    Inherits PanelBase

    Property SelectedJob As IRegisteredJob
    Property RegisteredJobs As IEnumerable(Of IRegisteredJob)
    Private ReadOnly InitialSelected As IRegisteredJob

    Public ReadOnly Property NewJobCommand As New Comando(AddressOf NewJob)
    Public ReadOnly Property AcceptSelectionCommand As New Comando(AddressOf Aceptar)

    Private Sub NewJob()
        Dim Options As New OpenFileDialogOptions With {.Title = Literals.SelectTheJob,
                                                       .Extensions = {FileExtensions.job}}
        Dim File = OpenFileDialog.SelectFile(Options)
        If File IsNot Nothing Then
            ' The new job is named after the file without its extension and appended. ToList
            ' materialises the sequence, so the panel and JobsConfiguration are given the same
            ' list.
            RegisteredJobs = RegisteredJobs.ConcatOne(New RegisteredJob With {.Name = File.NameWithoutExtension,
                                                                              .File = File}).ToList
            JobsConfiguration.RegisteredJobs = RegisteredJobs
        End If
    End Sub

    Public Shared Function [Select](SelectedJobName As String) As PanelResult(Of IRegisteredJob)
        Dim Panel As New PanelSelectRegisteredJob(SelectedJobName)
        ' SelectedJob is returned only when the window reports acceptance; otherwise the Cancelled
        ' result is returned.
        If VentanaBase.MostrarVentana(Panel) Then
            Return New PanelResult(Of IRegisteredJob)(Panel.SelectedJob, True)
        Else
            Return PanelResult(Of IRegisteredJob).Cancelled
        End If
    End Function

End Class
End Namespace
