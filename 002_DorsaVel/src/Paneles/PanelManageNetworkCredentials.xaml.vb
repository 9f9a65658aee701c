' Edits a list of host network credentials in a dialog that works on a copy. Show returns the
' edited collection only when the window reports acceptance, and otherwise returns the caller's
' original sequence.
Imports System.Collections.ObjectModel
Imports System.Windows
Imports ValmeZo
Imports ValmeZo.Language
Imports DorsaVel.Paneles
Imports Crono.Sql

Namespace Paneles
Public Class PanelManageNetworkCredentials
    Inherits PanelBase

    Public ReadOnly Property NetworkCredentials As ObservableCollection(Of HostNetworkCredentials)

    Private Sub New(networkCredentials As IEnumerable(Of HostNetworkCredentials))
        MyBase.New(Literals.NetworkCredentials)

        InitializeComponent()

        ' The input is passed through EmptyIfNull and CronoClone before it fills the observable
        ' list that the view edits.
        Me.NetworkCredentials = New ObservableCollection(Of HostNetworkCredentials)(networkCredentials.EmptyIfNull.CronoClone)

        Me.StartSize = New Size(300, 400)

        DataContext = New Clon(Me)

        AcceptIconVisible = False
    End Sub

    Public Shared Function Show(networkCredentials As IEnumerable(Of HostNetworkCredentials)) As IEnumerable(Of HostNetworkCredentials)
        Dim panel = New PanelManageNetworkCredentials(networkCredentials)

        ' If MostrarVentana returns False, the caller gets back the same networkCredentials object
        ' it passed in.
        Return If(VentanaBase.MostrarVentana(panel), panel.NetworkCredentials, networkCredentials)
    End Function

End Class
End Namespace
