''' <summary>  Clase que aglutina la configuración del servidor, para que trabaje con cada una de las partes necesarias </summary>
Public Class SydadexServerAnalysisInfo
    Implements IServerAnalysisInfo

    ''' <summary>
    ''' Built once when the class is first used and shared by every instance.
    ''' </summary>
    Public Shared ReadOnly DemoServerUri As New Uri("https://demoserver.example/")

    ''' <summary>
    ''' Plain auto-properties hold the server settings; none are validated or derived from one
    ''' another here.
    ''' </summary>
    Public Property ServerAddress As Uri Implements IServerAnalysisInfo.ServerAddress
    Public Property SydadexServerVersion As String Implements IServerAnalysisInfo.SydadexServerVersion
    Public Property Name As String Implements IServerAnalysisInfo.Name
    Public Property ServerDomainName As String Implements IServerAnalysisInfo.ServerDomainName
    Public Property IisUserDomainName As String Implements IServerAnalysisInfo.IisUserDomainName
    Public Property CatalogsUrl As Uri Implements IServerAnalysisInfo.CatalogsUrl
    Public Property ReportsUrl As Uri Implements IServerAnalysisInfo.ReportsUrl
    Public Property SaveReportUrl As Uri Implements IServerAnalysisInfo.SaveReportUrl
    ''' <summary>
    ''' LogsUrl and InfoUrl are strings, unlike the Uri-typed catalog and report addresses, so they
    ''' are not parsed as URIs when assigned.
    ''' </summary>
    Public Property LogsUrl As String Implements IServerAnalysisInfo.LogsUrl
    Public Property InfoUrl As String Implements IServerAnalysisInfo.InfoUrl
    Public Property SintaxErrors As IEnumerable(Of String) Implements IServerAnalysisInfo.SintaxErrors
    Public Property DeviceGuid As String Implements IServerAnalysisInfo.DeviceGuid
        Get
            ' Always reads Common.Device.DeviceGuid, so every instance reports the device's value
            ' and assignments through the setter are discarded.
            Return Common.Device.DeviceGuid
        End Get
        Set(value As String)
            'Solo lo vamos a obtener'
        End Set
    End Property
    Public Property SydadexAnalysisMinimumSupportedVersion As String Implements IServerAnalysisInfo.SydadexAnalysisMinimumSupportedVersion
    Public Property User As AuthenticatedUser Implements IServerAnalysisInfo.User

End Class
