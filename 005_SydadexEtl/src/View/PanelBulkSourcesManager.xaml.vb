' Lets the user edit a list of bulk sources in a dialog: the constructor copies the incoming
' sources into an observable collection and binds the panel through a Clon wrapper, and Show
' returns that edited collection as a list only when the dialog is accepted.
Imports System.Collections.ObjectModel
Imports ValmeZo
Imports Crono.Sql
Imports DorsaVel
Imports DorsaVel.Paneles

Namespace View
Public Class PanelBulkSourcesManager
    Inherits PanelBase
    Public ReadOnly Property Sources As ObservableCollection(Of Sql.ISource)
    ReadOnly Proyecto As Proyecto
    Public Sub New(sources As IEnumerable(Of Sql.ISource), pyto As Proyecto)
        MyBase.New(ValmeZo.Language.Literals.ManageSources)
        Me.InitializeComponent()
        Me.Proyecto = pyto
        Me._Sources = New ObservableCollection(Of Sql.ISource)(sources.EmptyIfNull)
        DataContext = New Clon(Me)
        Me.StartSize = New System.Windows.Size(475, 500)
        Me.AcceptIconVisible = False
        Me.MostrarBtnCancelar = False
    End Sub
    Public Shared Function Show(sources As IEnumerable(Of Sql.ISource), pyto As Proyecto) As IEnumerable(Of Sql.ISource)
        Dim panel As New PanelBulkSourcesManager(sources, pyto)
        If panel.ShowDialog Then
            Return panel.Sources.ToList
        End If
        ' On cancel the caller's own sequence comes back as given, so every edit made to the
        ' copied collection is discarded.
        Return sources
    End Function


End Class
End Namespace
