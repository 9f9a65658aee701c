' Answers environment questions from the registry and from Environment. It gives MIME types by
' file extension and caches each answer after the first lookup. It also names the installed .NET
' Framework 4 version from its release number, checks compatibility, and gives the OS name. A
' plain-text system report combines these with the user, the machine and the build version.
Imports ValmeZo
Imports Sydadex.Sql
Imports Microsoft.Win32

Public Class OperatingSystem
    Implements IOperatingSystem

    ''' <summary>
    ''' The cache is keyed by the extension exactly as passed, so ".PDF" and ".pdf" are looked up
    ''' and stored separately.
    ''' </summary>
    Private Dic As New Concurrent.ConcurrentDictionary(Of String, String)

    Private Const DefaultMime As String = "application/unknown"

    Public Function GetMimeType(extension As String) As String Implements IOperatingSystem.GetMimeType
        Return Dic.GetOrAdd(extension,
                            Function()
                                ' A missing key, a missing Content Type value or any registry
                                ' error all give the default, and that default is then cached like
                                ' a real answer.
                                Try
                                    Using key = Registry.ClassesRoot.OpenSubKey(extension)
                                        Return If(key?.GetValue("Content Type")?.ToString, DefaultMime)
                                    End Using
                                Catch ex As Exception
                                    Return DefaultMime
                                End Try
                            End Function)

    End Function

    Public ReadOnly Property NetFrameworkVersion As String Implements IOperatingSystem.NetFrameworkVersion
        Get

            Dim release = NetFrameworkRegistryKey.Release

            ' Thresholds run from highest to lowest and the first match wins. Release 461310 fails
            ' 461808 but meets 461308, which gives "4.7.1". A nonzero release below 378389 falls
            ' through to the unknown format with the number.
            Select Case release
                Case 0
                    Return Language.Literals.NotDetected
                Case Is >= 528040
                    Return "4.8 o superior"
                Case Is >= 461808
                    Return "4.7.2"
                Case Is >= 461308
                    Return "4.7.1"
                Case Is >= 460798
                    Return "4.7"
                Case Is >= 394802
                    Return "4.6.2"
                Case Is >= 394254
                    Return "4.6.1"
                Case Is >= 393295
                    Return "4.6"
                Case Is >= 379893
                    Return "4.5.2"
                Case Is >= 378675
                    Return "4.5.1"
                Case Is >= 378389
                    Return "4.5"
                Case Else
                    Return String.Format(Language.Literals.UnknownParenthesesReleaseParameter, release)
            End Select

        End Get
    End Property


    Public ReadOnly Property IsCompatible As Boolean Implements IOperatingSystem.IsCompatible
        Get
            ' This is the same bound as the 4.6.1 case, so 4.6.1 or later counts as compatible and
            ' an undetected release of 0 does not.
            Return NetFrameworkRegistryKey.Release >= 394254
        End Get
    End Property

    Public ReadOnly Property SystemInfo As String Implements IOperatingSystem.SystemInfo
        Get
            Dim sb As New Text.StringBuilder

            sb.AppendLine(Underlined("SYSTEM INFO").AddCrLf())
            sb.AppendLine($"DateTime: {Date.Now.ToIsoFormatWithTime()}")
            sb.AppendLine($"Username: {Environment.UserName}")
            sb.AppendLine($"MachineName: {Environment.MachineName}")
            sb.AppendLine($"ReleaseVersion: {EntryAssemblyInfo.VersionDisplayString}")
            sb.AppendLine($"SO: {FullName}")
            sb.AppendLine(String.Format(Language.Literals.FrameworkDotNetColonParameter, NetFrameworkVersion))

            Return sb.ToString()
        End Get
    End Property

    Public ReadOnly Property FullName As String Implements IOperatingSystem.FullName
        Get
            ' With a product name the result is "<product> (<OS version string>)"; an empty or
            ' missing name gives the OS version string alone.
            Dim s = Environment.OSVersion.ToString
            Dim p = MicrosoftWindowsNTCurrentVersionRegistryKey.ProductName
            If p.IsNullOrEmpty Then
                Return s
            Else
                Return $"{p} ({s})"
            End If
        End Get
    End Property

End Class
