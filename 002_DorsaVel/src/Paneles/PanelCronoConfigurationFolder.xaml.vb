' Lets the user choose the machine's configuration directory and stores the choice in
' Config.Machine. The constructor reads the current directory from CronoDirectories and turns on
' the custom option when that directory differs from the default. The option is also forced on
' when the entry assembly's product is Limitador. On save, the directory is checked only when the
' custom option is on; the flag and the directory are then written and Config.Machine.Save is
' called.
Imports System.IO
Imports System.Windows
Imports ValmeZo
Imports ValmeZo.Language
Imports Crono.Sql

Namespace Paneles

    Public Class PanelCronoConfigurationFolder
        Inherits PanelBase

        ''' <summary>
        ''' Evaluated once, when the panel is created, from the entry assembly's product.
        ''' </summary>
        Public ReadOnly Property IsLocalAllowed As Boolean = EntryAssembly.Product <> CronoProducts.Limitador

        Public Property UseCustomDirectory As Boolean

        Public Property DirectoryConfiguration As DirectoryInfo

        Private Sub New()
            MyBase.New(Literals.ConfigurationFolder)
            InitializeComponent()
            Me.DirectoryConfiguration = CronoDirectories.ConfigurationDirectory
            Me.UseCustomDirectory = Not CronoDirectories.ConfigurationDirectory.EsIgualA(CronoDirectories.DefaultConfigurationDirectory)
            ' Without local configuration allowed, a custom directory is the only choice, so the
            ' flag starts on.
            If Not Me.IsLocalAllowed Then
                Me.UseCustomDirectory = True
            End If
            StartSize = New Size(MyBase.MinWidth, MyBase.MinHeight)
            MyBase.IsHeightSizable = False
            MyBase.IsWidthSizable = False
            Me.DataContext = New Clon(Me)
        End Sub

        Public Overrides Function GuardarCambios() As Boolean
            ' When the custom option is off, no check is made, and the directory is still stored
            ' as it is.
            If Me.UseCustomDirectory Then
                If DirectoryConfiguration Is Nothing Then
                    UserInteraction.Box(Literals.ADirectoryMustBeSelected)
                    Return False
                End If

                If Not Me.DirectoryConfiguration.ExistsNow Then
                    UserInteraction.Box(Literals.TheSelectedDirectoryDoesNotExists)
                    Return False
                End If
            End If

            Config.Machine.UseMachineConfiguration = Me.UseCustomDirectory
            Config.Machine.ConfigurationDirectory = Me.DirectoryConfiguration
            Config.Machine.Save()
            Return True
        End Function

        Public Shared Sub Show()
            VentanaBase.MostrarVentana(New PanelCronoConfigurationFolder)
        End Sub
    End Class
End Namespace
