' Ribbon drop-down for a project's ETL environments. It exposes the project, a manage command and
' the selected environment as bindable properties, plus two commands built once per instance.
' ChangeSelectedEnvironmentCommand toggles the selection, and EnviromentPropertiesCommand opens
' PanelEntorno for the selected environment within the current project.
Imports DevExpress.Xpf.Bars
Imports DorsaVel
Imports ValmeZo
Imports System.Windows
Imports System.Windows.Input

Namespace View
Public Class RibbonButtonEnvironments : Inherits BarSubItem

    Public Shared ReadOnly ProjectProperty As DependencyProperty = DependencyProperty.Register(NameOf(Project), GetType(Proyecto), GetType(RibbonButtonEnvironments))
    Public Property Project As Proyecto
        Get
            Return GetValue(ProjectProperty)
        End Get
        Set(value As Proyecto)
            SetValue(ProjectProperty, value)
        End Set
    End Property


    Public Shared ReadOnly ManageCommandProperty As DependencyProperty = DependencyProperty.Register(NameOf(ManageCommand), GetType(ICommand), GetType(RibbonButtonEnvironments))
    Public Property ManageCommand As ICommand
        Get
            Return GetValue(ManageCommandProperty)
        End Get
        Set(value As ICommand)
            SetValue(ManageCommandProperty, value)
        End Set
    End Property


    Public Shared ReadOnly SelectedEnvironmentProperty As DependencyProperty = DependencyProperty.Register(NameOf(SelectedEnvironment), GetType(EtlEnvironment), GetType(RibbonButtonEnvironments))
    Public Property SelectedEnvironment As EtlEnvironment
        Get
            Return GetValue(SelectedEnvironmentProperty)
        End Get
        Set(value As EtlEnvironment)
            SetValue(SelectedEnvironmentProperty, value)
        End Set
    End Property


    ''' <summary>
    ''' Created with the instance, so bindings to the read-only property always see the same command
    ''' object.
    ''' </summary>
    Private ReadOnly _EnviromentPropertiesCommand As New Wpf.Comando(AddressOf EnviromentProperties)
    Public ReadOnly Property EnviromentPropertiesCommand As Wpf.Comando
        Get
            Return _EnviromentPropertiesCommand
        End Get
    End Property

    Sub EnviromentProperties()
        ' Without a selected environment there is nothing to show, so the command does nothing.
        If SelectedEnvironment Is Nothing Then Exit Sub
        PanelEntorno.Show(SelectedEnvironment, Project)
    End Sub

    Private ReadOnly _ChangeSelectedEnvironmentCommand As New Wpf.Comando(AddressOf ChangeSelectedEnvironment)
    Public ReadOnly Property ChangeSelectedEnvironmentCommand As Wpf.Comando
        Get
            Return _ChangeSelectedEnvironmentCommand
        End Get
    End Property

    Friend Sub ChangeSelectedEnvironment(ent As EtlEnvironment)
        ' Picking the environment that is already selected clears the selection, while picking
        ' another one replaces it; for example, A then A leaves Nothing, and A then B leaves B.
        If ent Is SelectedEnvironment Then
            SelectedEnvironment = Nothing
        Else
            SelectedEnvironment = ent
        End If
    End Sub

End Class
End Namespace
