' Captures a snapshot of the running machine, process, entry assembly, time zone, clock and
' optionally the licence, meant to be serialized as JSON. Most properties are filled by their
' initializers, in declaration order, before the constructor body runs. Building an instance
' downloads the current UTC time from a public time service and refreshes the shared CurrentDate,
' and SecondsDifference compares these two values. Info returns the serialized snapshot of a new
' instance without the licence.
Imports Crono.Sql

Public Class RuntimeInfo

    ''' <summary>
    ''' Permite forzar la fecha de hoy (DateTime.Now) para simulaciones
    ''' </summary>
    ''' <remarks></remarks>
    Private Shared CurrentDate As Date = Date.Now

    Property ComputerName As String = Device.ComputerName
    Property RuntimeEnvironment As String = EntryAssembly.RuntimeEnvironment.ToString
    Property OSFullName As String = Device.OSFullName
    Property ApplicationName As String = EntryAssembly.Product.DescriptionAttribute
    Property ApplicationVersion As String = EntryAssembly.VersionDisplayString
    Property PublicationDate As Date = EntryAssembly.PublicationDate
    ''' <summary>
    ''' [Try] supplies a fallback for lookups that can fail: Date.MinValue here, 0 for
    ''' UserDeviceCode and Nothing for DeviceGuid.
    ''' </summary>
    Property ExpirationDate As Date = [Try](Function() EntryAssembly.VersionExpirationDate, Date.MinValue)
    Property IsTesting As Boolean = CurrentDomain.IsTesting
    Property IsDevelopment As Boolean = EntryAssembly.IsDevelopment
    Property UserDeviceCode As Integer = [Try](Function() Device.UserDeviceCode, 0)
    Property DeviceGuid As String = [Try](Of String)(Function() Device.DeviceGuid, Nothing)
    Property Domain As String = Environment.UserDomainName
    Property Username As String = Device.UserName
    Property WindowsUserName As String = CurrentDomain.WindowsUserName
    Property Is64BitProcess As Boolean = Environment.Is64BitProcess
    Property NetCoreVersion As String = Device.NetCoreVersion.ToString
    Property FrameworkDescription As String = Device.FrameworkDescription
    Property OsPlatform As String = Device.OsPlatform.ToString
    Property IsUnix As Boolean = Device.IsUnix

    Property EntryAssemby As String = EntryAssembly.AssemblyName
    Property EntryAssembyVersion As String = EntryAssembly.VersionDisplayString
    Property CronoSqlVersion As String = CurrentDomain.CronoSqlVersion.ToString

    Property ConfigurationDirectory As String = CronoDirectories.ConfigurationDirectory?.ToString
    Property TimeZoneIanaCode As String = Device.IanaCode

    Property TimeZone As String = TimeZoneInfo.Local.DisplayName


    Property DateTime As Date = Date.Now
    Property DateTimeOffset As DateTimeOffset? = System.DateTimeOffset.Now
    ''' <summary>
    ''' A network download runs on every construction. The value is Nothing when no time could be
    ''' obtained.
    ''' </summary>
    Property WorldTimeApi As Date? = GetWorldTimeApi()

    ReadOnly Property SecondsDifference As Integer?
        Get
            If WorldTimeApi IsNot Nothing AndAlso Not WorldTimeApi.Value.IsMinDate Then
                ' Gives the seconds from the downloaded time to the shared CurrentDate, rounded to
                ' a whole number. For example, 10:00:30 against 10:00:00 gives 30. There is no
                ' value when the download failed or gave the minimum date.
                Return CurrentDate.Subtract(WorldTimeApi.Value).TotalSeconds
            Else
                Return Nothing
            End If
        End Get
    End Property

    Property CurrentCulture As String = Globalization.CultureInfo.CurrentCulture.ToString

    Public Property Licence As Licence

    Public Shared Function GetWorldTimeApi() As Date?

        CurrentDate = Date.Now 'Forzamos refrescar la fecha de hoy.

        Dim url = "https://worldtimeapi.org/api/timezone/Europe/Madrid".ToUri
        Dim jsonString = url.TryDownloadString(Nothing)

        If jsonString Is Nothing Then Return Nothing

        Return jsonString.TryToJsonElement.TryGetPropertyIfExists(Of Date?)("utc_datetime")

    End Function

    Public Shared Function Info() As String
        Return New RuntimeInfo().JsonSerialize
    End Function

    Public Sub New()
        Me.New(False)
    End Sub

    Public Sub New(includeLicence As Boolean)

        If includeLicence Then
            'El acceso a fichero sólo se usa aquí, menos en cronosql que carga la licencia desde la base de datos.
            Me.Licence = LicenceConfiguration.Licence
        End If

    End Sub

End Class
