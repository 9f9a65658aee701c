' Runs the dialog that creates a new ETL project. The user picks a directory, a data connection,
' whether to copy the demo project, and ETL options, which start from the defaults. On save, a
' directory that is missing or already belongs to a project is rejected. Otherwise a project is
' created there, given the chosen options, and saved. Show returns the chosen directory only when
' the window reports success, and Nothing otherwise.
Imports System.IO
Imports System.Windows
Imports System.Windows.Input
Imports DorsaVel
Imports DorsaVel.Paneles
Imports Sydadex.Sql
Imports ValmeZo

Namespace View
    Partial Public Class PanelNewProject
        Inherits PanelBase


        Public Property EtlOptions As IEtlOptions

        Public Property Directory As DirectoryInfo

        Public Property Connection As IDataSource

        Public Property CopyDemoProyect As Boolean

        Public Sub New()
            MyBase.New(ValmeZo.Language.Literals.NewProject)
            Me.InitializeComponent()

            Me.EtlOptions = EtlResources.DefaultEtlOptions

            StartSize = New Size(MinWidth, MinHeight)

            IsHeightSizable = False

            ' Controls bind to a Clon wrapper around the panel rather than to the panel itself.
            DataContext = New Clon(Me)

        End Sub

        Private Sub OnLoaded() Handles Me.Loaded
            ' Raises change notifications after load, so bound controls pick up values assigned in
            ' the constructor, such as the default options.
            Me.NotifySomePropertiesMightHaveChanged
        End Sub

        Public Shared Function Show() As DirectoryInfo

            Dim v As New PanelNewProject
            If VentanaBase.MostrarVentana(v) Then
                Return v.Directory
            Else
                Return Nothing
            End If

        End Function

        Public Overrides Function GuardarCambios() As Boolean
            If Not IsNothing(Directory) Then
                ' A directory that is already an ETL project directory is refused.
                If Directory.IsEtlProjectDirectory Then
                    ValmeZo.UserInteraction.BoxError(ValmeZo.Language.Literals.CannotCreateNewProjectInSelectedPathBecauseAlreadyContainsProjectOrItIsInsideAnotherProject)
                    Return False
                End If

                Dim p = Proyecto.CreateProject(Directory, Connection, CopyDemoProyect)
                ' The options are applied after CreateProject and before TrySave, so the saved
                ' project carries the user's choice.
                p.EtlOptions = EtlOptions
                p.TrySave
                Return True
            Else
                ValmeZo.UserInteraction.Box(ValmeZo.Language.Literals.SelectTheProjectDirectory)
                Return False
            End If

        End Function

        Private Sub TextBlock_PreviewMouseLeftButtonUp(sender As Object, e As MouseButtonEventArgs)
            ' Opens the options dialog seeded with the current options and replaces EtlOptions
            ' with whatever it returns.
            EtlOptions = PanelEtlOptions.Show(EtlOptions)
        End Sub
    End Class
End Namespace
