' Resolves the program's entry assembly and derives version, product, environment and update
' metadata from it. The assembly is picked by a marker attribute among the loaded assemblies, with
' fallbacks for tests and for normal launches. Most properties re-evaluate it on each read, while
' File and GitDirectory are memorized once. Update metadata comes from embedded resources, or for
' SDK release names from an UpdateInfo beside the executable, and a signed local UPDATES file can
' override VersionExpirationDate. RuntimeEnvironment classifies the run as Test, Development or
' Production, and that classification gates CheckSupportedVersion.
Imports System.Runtime.InteropServices
Imports System.IO
Imports System.Text
Imports Sydadex.Sql

Public MustInherit Class EntryAssembly
    Implements IStatic

    Public Shared ReadOnly Property Assembly As Reflection.Assembly
        Get
            ' SingleOrDefault throws when more than one loaded assembly carries the marker. When
            ' none does, tests use the executing assembly and other runs use the process entry
            ' assembly.
            Dim entry = CurrentDomain.LoadedAssemblies.Where(Function(a) a.HasAttribute(Of Sql.EntryAssemblyAttribute)()).SingleOrDefault
            If entry IsNot Nothing Then
                Return entry
            ElseIf CurrentDomain.IsTesting Then
                Return Reflection.Assembly.GetExecutingAssembly
            Else
                Return Reflection.Assembly.GetEntryAssembly
            End If
        End Get
    End Property

    Public Shared ReadOnly Property Name As String
        Get
            ' Nothing when no assembly was resolved.
            Return EntryAssembly.Assembly?.GetName.Name
        End Get
    End Property

    Public Shared ReadOnly Property IsRunningArchitecture64 As Boolean
        Get
            Return Device.RunningProcessorArchitecture = Architectures.x64
        End Get
    End Property

    Public Shared ReadOnly Property IsRunningArchitecture32 As Boolean
        Get
            Return Device.RunningProcessorArchitecture = Architectures.x32
        End Get
    End Property

    Public Shared ReadOnly Property AssemblyVersion As Version
        Get
            Return Assembly.GetName().Version
        End Get
    End Property

    Public Shared ReadOnly Property CurrentVersion As Version
        Get
            Return Assembly.GetName().Version
        End Get
    End Property

    Public Shared ReadOnly Property Company As String
        Get
            Return Assembly.Company
        End Get
    End Property

    Public Shared ReadOnly Property AssemblyName As String
        Get
            Return Assembly.AssemblyName
        End Get
    End Property

    Public Shared ReadOnly Property AssemblyProduct As String
        Get
            Return Assembly.AssemblyProduct
        End Get
    End Property

    Public Shared ReadOnly Property ShortDescription As String
        Get
            Return String.Format("{0} {1}", AssemblyProduct, VersionDisplayString)
        End Get
    End Property

    Public Shared ReadOnly Property LongDescription As String
        Get
            ' Adds the process architecture's description in parentheses after the product and
            ' version.
            Return String.Format("{0} ({1})", ShortDescription, Device.RunningProcessorArchitecture.DescriptionAttribute)
        End Get
    End Property

    Public Shared ReadOnly Property VersionDisplayString As String
        Get
            Return CurrentVersion.DisplayString
        End Get
    End Property

    Public Shared ReadOnly Property IsDevelopment As Boolean
        Get
            ' IsDevelopment and IsProduction are both False under tests, because
            ' RuntimeEnvironment reports Test first.
            Return EntryAssembly.RuntimeEnvironment = ValmeZo.RuntimeEnvironment.Development
        End Get
    End Property

    Public Shared ReadOnly Property IsProduction As Boolean
        Get
            Return EntryAssembly.RuntimeEnvironment = ValmeZo.RuntimeEnvironment.Production
        End Get
    End Property

    Public Shared ReadOnly Property GitDirectory As DirectoryInfo
        Get
            ' Computed once and stored under the key "GitDirectory"; the cast restores the type of
            ' the stored value.
            Return DirectCast(InstanceMemorizer(Of EntryAssembly).GetOnce(Function() EntryAssembly.File.Directory.GitDirectory, "GitDirectory"), DirectoryInfo)
        End Get
    End Property

    Public Shared ReadOnly Property Directory As DirectoryInfo
        Get
            ' Not memorized itself, but derived from the memorized File; Nothing when File is
            ' Nothing.
            Return EntryAssembly.File?.Directory
        End Get
    End Property

    Public Shared ReadOnly Property File As FileInfo
        Get
            Return DirectCast(InstanceMemorizer(Of EntryAssembly).GetOnce(Function() EntryAssembly.Assembly.Location.ToFileInfo(Nothing), "File"), FileInfo)
        End Get
    End Property

    Private Shared ReadOnly Property IsSDK As Boolean
        Get
            ' True for either of two fixed release names in the embedded update info.
            Return CommonResources.UpdateInfo.ReleaseName.IsIn({"SydadexSDK", "DorsaVel"})
        End Get
    End Property

    Private Shared ReadOnly Property UpdateInfo As UpdateInfo
        Get
            ' SDK builds prefer an UpdateInfo found in the entry directory and fall back to the
            ' embedded one when none is present; every other build uses the embedded one.
            If EntryAssembly.IsSDK And EntryAssembly.LocalUpdateInfo IsNot Nothing Then
                Return EntryAssembly.LocalUpdateInfo
            Else
                Return CommonResources.UpdateInfo
            End If
        End Get
    End Property

    Public Shared ReadOnly Property IsSquirrelRelease As Boolean
        Get
            Return EntryAssembly.ReleaseMode = ValmeZo.ReleaseMode.Squirrel
        End Get
    End Property

    Public Shared ReadOnly Property ReleaseMode As ReleaseMode
        Get
            Return EntryAssembly.UpdateInfo.ReleaseMode
        End Get
    End Property

    Public Shared ReadOnly Property ReleaseName As String
        Get
            Return EntryAssembly.UpdateInfo.ReleaseName
        End Get
    End Property

    Public Shared ReadOnly Property PublicationDate As Date
        Get
            Return EntryAssembly.UpdateInfo.PublicationDate.TruncateTime
        End Get
    End Property

    Public Shared ReadOnly Property Product As SydadexProducts
        Get
            Return EntryAssembly.Assembly.Product
        End Get
    End Property

    Public Shared ReadOnly Property MainColor As NamedColor
        Get
            Return EntryAssembly.Assembly.MainColor
        End Get
    End Property

    Public Shared Function LoadedAssembliesInfo(assemblies As IEnumerable(Of Reflection.Assembly)) As String
        With assemblies.Where(Function(a) Not a.IsDynamic)
            ' Dynamic assemblies are excluded. The byte total is scaled to megabytes, and CInt
            ' rounds to the nearest whole number with ties to even, so 157,286,400 bytes gives 150
            ' and 2.5 MB gives 2.
            Dim lenght As Integer = CInt(.Select(Function(a) a.Length).Sum / 1024 / 1024)
            Return String.Format(Language.Literals.ParameterLoadedAssembliesParenthesesParameterMb, .Count, lenght)
        End With
    End Function

    ''' <summary>
    ''' Cache for VersionExpirationDate; it stays empty until the first read.
    ''' </summary>
    Private Shared _VersionExpirationDate As Date?
    Public Shared Function LoadedAssembliesInfo() As String
        Return EntryAssembly.LoadedAssembliesInfo(CurrentDomain.LoadedAssemblies)
    End Function

    Public Shared Sub CheckSupportedVersion(minimumSupportedVersion As String)
        ' A Nothing minimum, or one that TryToVersion cannot turn into a version, disables the
        ' check.
        Dim minimumVersion = If(minimumSupportedVersion IsNot Nothing, minimumSupportedVersion.TryToVersion, Nothing)
        ' Only production runs are blocked. With minimum "2.5" and current 2.4, production throws
        ' a message listing both versions, while development and test runs continue.
        If minimumVersion IsNot Nothing AndAlso minimumVersion.IsGreaterThan(EntryAssembly.CurrentVersion) AndAlso EntryAssembly.IsProduction Then
            Dim s As New StringBuilder
            s.AppendLine(Language.Literals.ThisVersionOfSydadexAnalysisIsTooOldToConnectToThisServer)
            s.AppendLine()
            s.AppendLine(String.Format("{0} {1}", Language.Literals.CurrentVersionColon, EntryAssembly.CurrentVersion.ToString))
            s.AppendLine(String.Format("{0} {1}", Language.Literals.MinimumVersionSupportedColon, minimumVersion?.ToString))
            Throw New Exception(s.ToString)
        End If
    End Sub

    Public Shared ReadOnly Property RuntimeEnvironment As RuntimeEnvironment
        Get
            ' Order matters: tests win even with a zero version, and only a non-zero version
            ' outside tests counts as production.
            If CurrentDomain.IsTesting Then
                Return ValmeZo.RuntimeEnvironment.Test
            ElseIf EntryAssembly.Assembly.IsZeroVersion Then
                Return ValmeZo.RuntimeEnvironment.Development
            Else
                Return ValmeZo.RuntimeEnvironment.Production
            End If
        End Get
    End Property

    Public Shared ReadOnly Property LocalUpdateInfo As UpdateInfo
        Get
            Return EntryAssembly.Directory.UpdateInfo
        End Get
    End Property

    Public Shared ReadOnly Property IsUpdateInfoLocallyModified As Boolean
        Get
            ' True only when the effective expiration date came from a signed local UPDATES file
            ' whose date differs from the update info in use.
            Return EntryAssembly.VersionExpirationDate <> EntryAssembly.UpdateInfo.VersionExpirationDate
        End Get
    End Property

    Public Shared ReadOnly Property ImmediateUpdate As Boolean
        Get
            Return EntryAssembly.UpdateInfo.ImmediateUpdate
        End Get
    End Property

    Public Shared ReadOnly Property VersionExpirationDate As Date
        Get
            ' Under tests the cached value is ignored and the file is re-read on every access.
            If Not _VersionExpirationDate.HasValue Or CurrentDomain.IsTesting Then
                Dim fileUpdates = Sydadex.Sql.ExtensionesDeDirectoryInfo.Combine(Directory, "UPDATES")
                Dim localUpdateInfo = fileUpdates.TrySydadexDeserialize(Of UpdateInfo)()
                Dim originalUpdateInfo = UpdateInfo
                ' The local file overrides the date only when it deserializes, is signed, and
                ' names the same update as the update info in use; otherwise that update info's
                ' own date is used.
                If localUpdateInfo IsNot Nothing AndAlso fileUpdates.IsSqlSigned AndAlso originalUpdateInfo.Name = localUpdateInfo.Name Then
                    _VersionExpirationDate = localUpdateInfo.VersionExpirationDate
                Else
                    _VersionExpirationDate = originalUpdateInfo.VersionExpirationDate
                End If
            End If

            Return _VersionExpirationDate.Value
        End Get
    End Property

    Public Shared ReadOnly Property IsLastVersionInstalled As Boolean
        Get
            Dim v = SydadexDirectories.SquirrelRoot?.LastVersion
            ' Without a Squirrel root or a recorded last version, the running build counts as the
            ' latest.
            Return If(v Is Nothing, True, v.IsEqualVersion(CurrentVersion))
        End Get
    End Property

    Protected Sub New()

    End Sub
End Class
