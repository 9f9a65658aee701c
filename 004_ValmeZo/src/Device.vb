' Gathers static facts about the machine, the process and the user: a persistent device
' identifier, pointer-size architecture, keyboard modifier state, OS platform, runtime versions,
' and the Windows user with its directory groups. DeviceGuid and CurrentWindowsUser are computed
' on first use and then kept for the life of the process; the other members are evaluated on each
' read. UserDeviceCode builds on the cached device identifier, so it first resolves DeviceGuid
' from the device file.
Imports System.Runtime.InteropServices
Imports System.IO
Imports Sydadex.Sql

Public MustInherit Class Device
    Implements IStatic

    ''' <summary>
    ''' Holds the result of DeviceGuid, including the fallback text, so later reads skip the device
    ''' file.
    ''' </summary>
    Private Shared _DeviceGuid As String
    Private Shared _CurrentWindowsUser As New Memorizer(Of AuthenticatedUser)

    Public Shared ReadOnly Property DeviceGuid As String
        Get
            If _DeviceGuid Is Nothing Then
                Dim f = DeviceFile.File

                Dim storedDevice As DeviceFile = Nothing
                ' With no file location there is no stored device. A missing file gets a fresh
                ' DeviceFile, saved so later runs reuse its Guid. An existing file is read only
                ' when it is signed, so an unsigned file also leaves storedDevice as Nothing.
                If f Is Nothing Then
                    storedDevice = Nothing
                ElseIf Not f.Exists Then
                    storedDevice = New DeviceFile
                    storedDevice.Save()
                ElseIf f.IsSqlSigned Then
                    storedDevice = f.TrySydadexDeserialize(Of DeviceFile)()
                End If
                ' When there is no device or no Guid, the result is the literal "Not valid.",
                ' which is then cached like a real identifier.
                _DeviceGuid = (storedDevice?.Guid).NullIfEmpty().IfIsNull("Not valid.")
            End If

            Return _DeviceGuid
        End Get
    End Property

    Public Shared ReadOnly Property RunningProcessorArchitecture As Architectures
        Get
            ' Pointer size reflects the running process rather than the OS, so a 32-bit process on
            ' a 64-bit system sees 4 and reports x32.
            If Marshal.SizeOf(GetType(IntPtr)) = 8 Then
                Return Architectures.x64
            End If
            Return Architectures.x32
        End Get
    End Property

    Public Shared ReadOnly Property IsControlKeyDown As Boolean
        Get
            ' Each key check returns False rather than failing when no keyboard service is
            ' registered in Statics.
            Return Statics.Keyboard IsNot Nothing AndAlso Statics.Keyboard.Control
        End Get
    End Property

    Public Shared ReadOnly Property IsShiftKeyDown As Boolean
        Get
            Return Statics.Keyboard IsNot Nothing AndAlso Statics.Keyboard.Shift
        End Get
    End Property

    Public Shared ReadOnly Property IsEscKeyDown As Boolean
        Get
            Return Statics.Keyboard IsNot Nothing AndAlso Statics.Keyboard.Esc
        End Get
    End Property

    Public Shared ReadOnly Property IsControlShiftKeyDown As Boolean
        Get
            Return IsShiftKeyDown AndAlso Device.IsControlKeyDown
        End Get
    End Property

    Public Shared ReadOnly Property IsAltKeyDown As Boolean
        Get
            Return Statics.Keyboard IsNot Nothing AndAlso Statics.Keyboard.Alt
        End Get
    End Property


    Public Shared ReadOnly Property ComputerName As String
        Get
            Return Environment.MachineName
        End Get
    End Property

    Public Shared ReadOnly Property UserName As String
        Get
            Return CurrentDomain.WindowsUserName
        End Get
    End Property

    Public Shared ReadOnly Property CurrentWindowsUser As AuthenticatedUser
        Get
            ' The Memorizer builds the user once through GetWindowsUser and returns the stored
            ' value on later reads.
            Return _CurrentWindowsUser.GetOrAdd(AddressOf GetWindowsUser)
        End Get
    End Property

    Private Shared Function GetWindowsUser() As AuthenticatedUser
        Dim ret As AuthenticatedUser = Nothing
        ' SessionInformation.Add runs the callback under a labelled step. The callback returns
        ' nothing, so the user is passed out through the captured ret variable.
        SessionInformation.Add("Getting windows user",
                               Sub()
                                   Dim name = UserName
                                   Dim group = ActiveDirectory.CurrentUserRootGroup
                                   ret = New AuthenticatedUser With {.Username = name,
                                                                     .Mode = SydadexAuthenticationMode.Windows,
                                                                     .Groups = group.GruposDe(name).ToList}
                               End Sub)
        Return ret
    End Function

    Public Shared ReadOnly Property MachineId As Integer
        Get
            Return Sydadex.Sql.CurrentDomain.MachineId
        End Get
    End Property

    Public Shared ReadOnly Property UserDeviceCode As Integer
        Get
            ' Hashes the device identifier joined with the user name, so two users on one device,
            ' or one user on two devices, get different codes.
            Return (Device.DeviceGuid & UserName).Md5Integer
        End Get
    End Property

    Public Shared ReadOnly Property IanaCode As String
        Get
            ' Falls back to the local time zone Id when no IANA time-zone service is registered or
            ' the service returns Nothing.
            Return (Statics.IanaTimeZone?.CurrentIanaCode).IfIsNull(TimeZoneInfo.Local.Id)
        End Get
    End Property

    Public Shared ReadOnly Property OSFullName As String
        Get
            Return Statics.OperatingSystem?.FullName
        End Get
    End Property

    Public Shared ReadOnly Property NetCoreVersion As Version
        Get
            Return Environment.Version
        End Get
    End Property

    Public Shared ReadOnly Property FrameworkDescription As String
        Get
            Return RuntimeInformation.FrameworkDescription
        End Get
    End Property

    Public Shared ReadOnly Property OsPlatform As OsPlatforms
        Get
            ' Checked in the order OSX, Windows, Linux; any other platform maps to Unknown.
            If RuntimeInformation.IsOSPlatform(System.Runtime.InteropServices.OSPlatform.OSX) Then
                Return OsPlatforms.OSX
            ElseIf RuntimeInformation.IsOSPlatform(System.Runtime.InteropServices.OSPlatform.Windows) Then
                Return OsPlatforms.Windows
            ElseIf RuntimeInformation.IsOSPlatform(System.Runtime.InteropServices.OSPlatform.Linux) Then
                Return OsPlatforms.Linux
            Else
                Return OsPlatforms.Unknown
            End If
        End Get
    End Property

    Public Shared ReadOnly Property IsUnix As Boolean
        Get
            ' Unknown platforms count as not Unix.
            Return Device.OsPlatform.IsIn({OsPlatforms.OSX, OsPlatforms.Linux})
        End Get
    End Property

    Public Shared ReadOnly Property PostgreSQLInstalled As Boolean
        Get
            ' Only checks that the expected directory exists.
            Return SydadexDirectories.PostgreSQLDirectory.Exists
        End Get
    End Property

    Protected Sub New()
    End Sub
End Class
