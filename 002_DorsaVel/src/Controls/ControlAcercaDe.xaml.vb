' Backs an about-box control whose template shows version, installation, system and licence
' details, and whose handlers open related panels. OnApplyTemplate fills named template labels, so
' those lookups only work once a template is applied. ActualizarInfoLicencia reloads the licence
' from the shared configuration and is re-run after each licence change. ShowSystemInfo and
' ShowLicenceInfo are mirrored into read-only column-visibility properties, and
' IsRegisteredProduct mirrors whether a licence is loaded, for the template to bind to.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Documents
Imports System.Windows.Input
Imports ValmeZo
Imports Sydadex.Sql
Imports DorsaVel.Paneles
Imports System.Text

Namespace Controls
    Public Class ControlAcercaDe
        Inherits Control

        ''' <summary>
        ''' Licence cached by the last refresh; Nothing means the product is unregistered.
        ''' </summary>
        Private Licence As ValmeZo.Licence
        Private IsDownloadingUpdate As Boolean

        Sub New()
            InitializeComponent()
        End Sub

        Public Shared ReadOnly MostrarOpcionesAvanzadasProperty As DependencyProperty = DependencyProperty.Register("MostrarOpcionesAvanzadas", GetType(Boolean), GetType(ControlAcercaDe), New FrameworkPropertyMetadata(True))
        Public Property MostrarOpcionesAvanzadas As Boolean
            Get
                Return CBool(GetValue(MostrarOpcionesAvanzadasProperty))
            End Get
            Set(ByVal value As Boolean)
                SetValue(MostrarOpcionesAvanzadasProperty, value)
            End Set
        End Property

        Public Shared ReadOnly ShowSystemInfoProperty As DependencyProperty = DependencyProperty.Register("ShowSystemInfo", GetType(Boolean), GetType(ControlAcercaDe), New FrameworkPropertyMetadata(True, AddressOf OnInfoVisibilityChanged))
        Public Property ShowSystemInfo As Boolean
            Get
                Return CBool(GetValue(ShowSystemInfoProperty))
            End Get
            Set(ByVal value As Boolean)
                SetValue(ShowSystemInfoProperty, value)
            End Set
        End Property

        Public Shared ReadOnly ShowLicenceInfoProperty As DependencyProperty = DependencyProperty.Register("ShowLicenceInfo", GetType(Boolean), GetType(ControlAcercaDe), New FrameworkPropertyMetadata(True, AddressOf OnInfoVisibilityChanged))
        Public Property ShowLicenceInfo As Boolean
            Get
                Return CBool(GetValue(ShowLicenceInfoProperty))
            End Get
            Set(ByVal value As Boolean)
                SetValue(ShowLicenceInfoProperty, value)
            End Set
        End Property

        ''' <summary>
        ''' Both read-only flags are recomputed from both source properties whichever one changed,
        ''' keeping the pair consistent.
        ''' </summary>
        Private Shared Sub OnInfoVisibilityChanged(cad As ControlAcercaDe, e As DependencyPropertyChangedEventArgs)
            cad.SetValue(IsFirstColumnVisiblePropertyKey, cad.ShowSystemInfo)
            cad.SetValue(IsSecondColumnVisiblePropertyKey, cad.ShowLicenceInfo)
        End Sub

        ''' <summary>
        ''' Registered read-only: only this class holds the key, so bindings can read the column
        ''' visibility but cannot set it.
        ''' </summary>
        Private Shared ReadOnly IsFirstColumnVisiblePropertyKey As DependencyPropertyKey = DependencyProperty.RegisterReadOnly("IsFirstColumnVisible", GetType(Boolean), GetType(ControlAcercaDe), New FrameworkPropertyMetadata(True))
        Public Shared ReadOnly IsFirstColumnVisibleProperty As DependencyProperty = IsFirstColumnVisiblePropertyKey.DependencyProperty
        Public ReadOnly Property IsFirstColumnVisible As Boolean
            Get
                Return GetValue(IsFirstColumnVisibleProperty)
            End Get
        End Property

        Private Shared ReadOnly IsSecondColumnVisiblePropertyKey As DependencyPropertyKey = DependencyProperty.RegisterReadOnly("IsSecondColumnVisible", GetType(Boolean), GetType(ControlAcercaDe), New FrameworkPropertyMetadata(True))
        Public Shared ReadOnly IsSecondColumnVisibleProperty As DependencyProperty = IsSecondColumnVisiblePropertyKey.DependencyProperty
        Public ReadOnly Property IsSecondColumnVisible As Boolean
            Get
                Return GetValue(IsSecondColumnVisibleProperty)
            End Get
        End Property

        ''' <summary>
        ''' Stays False until the first licence refresh in OnApplyTemplate.
        ''' </summary>
        Private Shared ReadOnly IsRegisteredProductPropertyKey As DependencyPropertyKey = DependencyProperty.RegisterReadOnly("IsRegisteredProduct", GetType(Boolean), GetType(ControlAcercaDe), New FrameworkPropertyMetadata(False))
        Public Shared ReadOnly IsRegisteredProductProperty As DependencyProperty = IsRegisteredProductPropertyKey.DependencyProperty
        Public ReadOnly Property IsRegisteredProduct As Boolean
            Get
                Return CBool(GetValue(IsRegisteredProductProperty))
            End Get
        End Property

        ''' <summary>
        ''' Must run after Licence is reassigned, because the flag is a stored copy and is not
        ''' computed on read.
        ''' </summary>
        Private Sub UpdateIsRegisteredProduct()
            SetValue(IsRegisteredProductPropertyKey, Me.Licence IsNot Nothing)
        End Sub

        Public Overrides Sub OnApplyTemplate()
            MyBase.OnApplyTemplate()
            ActualizarInfoLicencia()
            Me.FindTemplateElement(Of Label)("Version").Content = String.Format(ValmeZo.Language.Literals.VersionColonParameter, EntryAssembly.LongDescription)
            Me.FindTemplateElement(Of Label)("deployInfo").Content = String.Format(ValmeZo.Language.Literals.InstallationTypeColonParameter, EntryAssembly.ReleaseMode.DescriptionAttribute)
            Me.FindTemplateElement(Of Label)("SO").Content = String.Format(ValmeZo.Language.Literals.OperatingSystemColonParameter, Statics.OperatingSystem.FullName)
            Me.FindTemplateElement(Of Label)("Framework").Content = String.Format(ValmeZo.Language.Literals.FrameworkDotNetColonParameter, Device.FrameworkDescription)
            ' Inserting a line break before the placeholder puts the device identifier on its own
            ' line below the label text.
            Me.FindTemplateElement(Of Label)("deviceGuid").Content = String.Format(ValmeZo.Language.Literals.DeviceIdentifierColonParameter.Replace("{0}", vbNewLine & "{0}"), Device.DeviceGuid)
        End Sub

        Private Sub ActualizarInfoLicencia()
            ' Re-read on every refresh rather than kept, so deletions and new registrations show
            ' up.
            licence = Common.LicenceConfiguration.Licence
            UpdateIsRegisteredProduct()
            Dim licEstado As Label = Me.FindTemplateElement(Of Label)("licEstado")

            ' When unregistered, only the status label is set; the number, organisation, contact
            ' and e-mail labels are filled only when a licence exists and otherwise keep their
            ' previous content.
            If Me.licence Is Nothing Then
                licEstado.Content = ValmeZo.Language.Literals.UnregisteredProduct
            Else
                ' Expired licences still show their details; only the status text differs.
                If licence.EstaCaducada Then
                    licEstado.Content = ValmeZo.Language.Literals.ExpiredLicense
                Else
                    licEstado.Content = ValmeZo.Language.Literals.ProductActivated
                End If
                Me.FindTemplateElement(Of Label)("licNum").Content = String.Format(ValmeZo.Language.Literals.LicenseNumberColonParameter, licence.LicenceKey.CodifyLicNumber)
                Me.FindTemplateElement(Of Label)("licOrg").Content = String.Format(ValmeZo.Language.Literals.OrganizationColonParameter, licence.Company)
                Me.FindTemplateElement(Of Label)("licContacto").Content = String.Format(ValmeZo.Language.Literals.ContactColonParameter, licence.Name)
                Me.FindTemplateElement(Of Label)("licEmail").Content = String.Format(ValmeZo.Language.Literals.EmailColonParameter, licence.Mail)
                If licence.ServerName.IsNotNullOrEmpty Then
                End If
            End If
        End Sub

        Public Shared Function GenerarListadoLibrerias() As IO.FileInfo
            Dim Listado As IO.FileInfo = Common.TempDirectory.GetTempFile(FileExtensions.html)
            Dim texto As New StringBuilder
            texto.AppendLine($"{ValmeZo.Language.Literals.Name}|{ValmeZo.Language.Literals.Version}|{ValmeZo.Language.Literals.Language}|{ValmeZo.Language.Literals.Location}")
            ' Alignment row: name and location are left-aligned, version and culture are centred.
            texto.AppendLine("|:----|:----:|:----:|:-----|")
            For Each libreria In Ensamblado.Todos
                ' The null-conditional calls leave the language cell empty for an assembly with no
                ' culture.
                texto.AppendLine($"| {libreria.Name} | {libreria.Version} | {libreria.Culture?.ToCultureInfo?.DisplayName} | {libreria.Location}")
            Next

            ' Braces are doubled because this is an interpolated string; the style centres the
            ' table with a 40px margin.
            Listado.TryWriteText($"<style>table{{margin: 40px auto;}}</style>{texto.ToString.MarkDownTransform}")
            Return Listado
        End Function

        Private Sub CambiarLicencia()
            ' Ctrl-click deletes the current licence after confirmation and then offers
            ' registration; a plain click opens the licence panel and refreshes only when it
            ' returns a result.
            If Device.IsControlKeyDown Then
                If UserInteraction.Question(ValmeZo.Language.Literals.AskWantDeleteTheLicenseCurrentlyUsing) Then
                    LicenceConfiguration.DeleteLicence()
                    ActualizarInfoLicencia()
                    UserInteraction.Box(ValmeZo.Language.Literals.LicenceDeleted)
                    ' Runs after the deletion notice so the user can register again at once; its
                    ' own refresh follows only a True result.
                    Register()
                End If
            ElseIf PanelLicencia.Abrir IsNot Nothing Then
                ActualizarInfoLicencia()
            End If
        End Sub

        Private Sub Register()
            If PanelRegistro.Abrir = True Then
                ActualizarInfoLicencia()
            End If
        End Sub

        Private Sub GratitudesPanel(sender As Object, e As MouseButtonEventArgs)
            Paneles.VentanaBase.MostrarVentana(New PanelAgradecimientos)
        End Sub

        Private Sub ConfigFolder(sender As Object, e As MouseButtonEventArgs)
            PanelSydadexConfigurationFolder.Show()
        End Sub

        Private Sub VerifyInstallation()
            If Device.IsControlKeyDown Then
                ' Ctrl-click produces the assembly list file and starts it instead of opening the
                ' environment panel.
                GenerarListadoLibrerias.Start()
                Return
            End If
            PanelEnvironmentInformation.Show(PanelEnvironmentInformationViews.Runtime)
        End Sub

        Private Sub Eula()
            ' The EULA text is shown wrapped, so the horizontal scroll bar is turned off.
            PanelTexto.Show(CommonResources.EULA, New PanelTextOptions With {.Title = ValmeZo.Language.Literals.Eula, .UseTextWrap = True, .ShowHorizontalScrollBar = False})
        End Sub

    End Class
End Namespace
