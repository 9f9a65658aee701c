Imports System.Collections.ObjectModel
Imports ValmeZo
Imports Sydadex.Sql
Imports DorsaVel
Imports DorsaVel.Paneles
Namespace View
Partial Public Class PanelReportsManagement
    Inherits PanelBase

    ''' <summary>
    ''' Edits a project's report list in a dialog. The constructor fills an observable collection
    ''' from the project's reports, GuardarCambios writes that collection back to the project, and
    ''' Show opens the panel modally and saves the project when the dialog is accepted.
    ''' </summary>
    Public ReadOnly Property Reports As ObservableCollection(Of EtlReport)
    Public ReadOnly Property Project As Proyecto

    Public Sub New(project As Proyecto)
        MyBase.New(Common.Language.Literals.ReportManager)


        InitializeComponent()
        ' The read-only auto-properties can be assigned only here in the constructor, so the panel
        ' keeps the same project and collection for its whole life.
        _Project = project
        ' The panel edits its own collection, and Project.Reports is replaced only in
        ' GuardarCambios.
        _Reports = New ObservableCollection(Of EtlReport)(project.Reports.EmptyIfNull.SydadexClone())
        DataContext = New Clon(Me)
        StartSize = New System.Windows.Size(420, 500)

        ' The accept icon and the cancel button are hidden.
        AcceptIconVisible = False
        MostrarBtnCancelar = False
    End Sub

    Public Overrides Function GuardarCambios() As Boolean
        Project.Reports = Reports.NullIfEmpty
        Return True
    End Function

    Public Shared Function Show(project As Proyecto) As Boolean
        ' The project is saved only when the dialog returns True.
        If New PanelReportsManagement(project).ShowDialog Then
            project.TrySave
            Return True
        Else
            Return False
        End If
    End Function

End Class
End Namespace
