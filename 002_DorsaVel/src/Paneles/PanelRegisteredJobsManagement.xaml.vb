' Window for managing registered jobs without accept or cancel buttons. The constructor builds
' NodeRegisteredJobs from SydadexClone results of the configured jobs. The status bar appears only
' when the entry assembly's product is SydadexJobs.
Imports ValmeZo
Imports Sydadex.Sql
Imports System.Windows
Namespace Paneles
Partial Public Class PanelRegisteredJobsManagement
    Inherits PanelBase

    Public ReadOnly Property ShowStatusBar As Boolean
        Get
            Return EntryAssembly.Product = SydadexProducts.SydadexJobs
        End Get
    End Property

    Public Property ShowHelpButton As Boolean

    Private Sub New(showHelpButton As Boolean)
        MyBase.New(ValmeZo.Language.Literals.JobManager)
        InitializeComponent()
        Me.ShowHelpButton = showHelpButton
        ' A null RegisteredJobs list becomes an empty list.
        _NodeJobs = New NodeRegisteredJobs(JobsConfiguration.RegisteredJobs.EmptyIfNull.SydadexClone().ToList())
        StartSize = New Size(300, 400)
        DataContext = New Clon(Me)
        MostrarBtnAceptar = False
        MostrarBtnCancelar = False
        ' Accepting only closes the window.
        BtnAceptarSoloCierra = True
    End Sub

    Public Shared Function Create(showHelpButton As Boolean) As PanelRegisteredJobsManagement
        Return New PanelRegisteredJobsManagement(showHelpButton)
    End Function

    Public Shared Sub Show(showHelpButton As Boolean)
        VentanaBase.MostrarVentana(Create(showHelpButton))
    End Sub

    Public ReadOnly Property NodeJobs As NodeRegisteredJobs

End Class
End Namespace
