' Holds the user's layout choices: the selected view, where the preview sits, and one column set
' per grid. SelectedViewName is the string form that the interface exposes. SelectedView is the
' matching AvailableView object, and the class keeps the two in step. Each column set starts with
' its class's default columns.
Imports ValmeZo
Imports ValmeZo.Language
Imports Sydadex.Sql
Imports System.Xml.Serialization

Public Class AppConfiguration
    Implements IAppConfiguration
    Public Property SelectedViewName As String Implements IAppConfiguration.SelectedViewName
    Private _SelectedView As AvailableViews.AvailableView = AvailableViews.Tables
    Public Property SelectedView As AvailableViews.AvailableView
        Get
            ' Re-resolves the view whenever the stored name no longer matches the cached view. For
            ' example, if the name becomes "Jobs" while Tables is cached, this returns Jobs. If
            ' the name is unknown, FromId returns Nothing and the setter falls back to Tables.
            If Not Me.SelectedViewName.EsEquivalente(Me._SelectedView.Id) Then Me.SelectedView = AvailableViews.FromId(Me.SelectedViewName)
            Return Me._SelectedView
        End Get
        Set(ByVal value As AvailableViews.AvailableView)
            ' A Nothing value becomes Tables, so the getter never returns Nothing and the name is
            ' rewritten to "Tables".
            If value Is Nothing Then value = AvailableViews.Tables
            Me.SelectedViewName = value.Id
            Me._SelectedView = value
        End Set
    End Property

    Public Property PreviewLocation As PreviewLocation = PreviewLocation.Right Implements IAppConfiguration.PreviewLocation

    Public Property TableColumns As New TableColumns Implements IAppConfiguration.TableColumns
    Public Property ProcedureColumns As New ProcedureColumns Implements IAppConfiguration.ProcedureColumns
    Public Property OtherColumns As New OtherColumns Implements IAppConfiguration.OtherColumns
    Public Property FileColumns As New FileColumns Implements IAppConfiguration.FileColumns
    Public Property ImplementationColumns As New ImplementationColumns Implements IAppConfiguration.ImplementationColumns
    Public Property JobColumns As New JobColumns Implements IAppConfiguration.JobColumns

End Class
