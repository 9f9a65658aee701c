' Wraps one MSBuild project file and reads or writes its metadata, taking each value from the
' project XML for SDK-style projects and from a VisualStudioAssembly in the project directory for
' .NET Framework projects. Most getters reload the file through Properties on every access, and
' SetProperty saves after each change, so a read always reflects what is on disk. ProjectType
' decides the branch that PackageId, Authors, Description, the version getters and SetVersion
' take. ProjectReference resolves referenced project files into new instances, which
' AllReferences, AllPackageReferences and Info walk recursively.
Imports System.Drawing
Imports System.IO
Imports System.Reflection
Imports System.Text
Imports System.Xml.Linq
Imports Sydadex
Imports ValmeZo
Imports ValmeZo.Language
Imports Sydadex.Sql

Public Class VisualStudioProject
    Public ReadOnly Property File As FileInfo
    Public ReadOnly Property VisualStudioAssembly As VisualStudioAssembly
    Public ReadOnly Property Sdk As String
    ''' <summary>
    ''' Schema namespace of old-style MSBuild files; SetProperty uses it so elements added to .NET
    ''' Framework projects share the document's namespace.
    ''' </summary>
    Private Ns As XNamespace = "http://schemas.microsoft.com/developer/msbuild/2003"

    Public Sub New(fi As FileInfo)
        File = fi
        ' VisualStudioAssembly is created only when the file exists and ProjectType reports
        ' NetFramework; in every other case it stays Nothing.
        If File.Exists AndAlso ProjectType = ProjectType.NetFramework Then
            VisualStudioAssembly = New VisualStudioAssembly(File.Directory)
        End If
        ' Sdk holds the root element's sdk attribute, or Nothing when the file cannot be read or
        ' has no such attribute, which is what IsSdkFormat tests.
        _Sdk = File.TryReadXmlDocument()?.Root.GetAttributeValue("sdk")
    End Sub

    Public ReadOnly Property IsSdkFormat As Boolean
        Get
            Return Sdk IsNot Nothing
        End Get
    End Property

    Public ReadOnly Property Directory As DirectoryInfo
        Get
            Return File.Directory
        End Get
    End Property

    Public ReadOnly Property Name As String
        Get
            Return File.NameWithoutExtension
        End Get
    End Property

    Private ReadOnly Property Properties As XElement
        Get
            ' The file is read again on each access, so every caller works on a fresh document
            ' rather than a cached one.
            Dim document = File.TryReadXmlDocument()
            If document Is Nothing Then
                Return Nothing
            End If
            ' Only the first PropertyGroup is used, so values in later groups are not seen by the
            ' getters or by SetProperty.
            Return document.Root.GetChild("PropertyGroup")
        End Get
    End Property

    Public ReadOnly Property Product As String
        Get
            If IsSdkFormat Then
                Return Properties.GetChildValue("Product")
            Else
                Return VisualStudioAssembly.AssemblyProduct
            End If
        End Get
    End Property

    Public ReadOnly Property Title As String
        Get
            If IsSdkFormat Then
                ' SDK-style projects have no separate title, so the Product value is returned.
                Return Product
            Else
                Return VisualStudioAssembly.Title
            End If
        End Get
    End Property

    Public ReadOnly Property ProjectType As ProjectType
        Get
            ' An unreadable file or one without a PropertyGroup is classified as None before any
            ' framework is looked at.
            If Properties Is Nothing Then
                Return DralaZa.ProjectType.None
            End If
            Dim fw As String = TargetFrameworks.FirstOrDefault
            ' Any project whose root lacks the sdk attribute counts as NetFramework, whatever its
            ' target. Otherwise the first target decides: for example TargetFrameworks
            ' "netstandard2.1;net6.0" gives NetStandard, and a moniker not listed here gives None.
            If Not (File.ReadXDocument()?.Root).HasAttribute("sdk") Then
                Return DralaZa.ProjectType.NetFramework
            ElseIf fw = "netstandard2.0" Then
                Return DralaZa.ProjectType.NetStandard
            ElseIf fw = "netstandard2.1" Then
                Return DralaZa.ProjectType.NetStandard
            ElseIf fw = "netcoreapp3.1" Then
                Return DralaZa.ProjectType.NetCore
            ElseIf fw = "net5.0" Then
                Return DralaZa.ProjectType.NetCore
            ElseIf fw = "net6.0" Then
                Return DralaZa.ProjectType.NetCore
            ElseIf fw = "net6.0-windows" Then
                Return DralaZa.ProjectType.NetCore
            ElseIf fw = "net6.0-windows7.0" Then
                Return DralaZa.ProjectType.NetCore
            ElseIf fw = "net48" Then
                Return DralaZa.ProjectType.NetFramework
            Else
                Return DralaZa.ProjectType.None
            End If
        End Get
    End Property

    Public ReadOnly Property Company As String
        Get
            If IsSdkFormat Then
                Return Properties.GetChildValue("Company")
            Else
                Return VisualStudioAssembly.Company
            End If
        End Get
    End Property

    Public Property Copyright As String
        Get
            If IsSdkFormat Then
                Return Properties.GetChildValue("Copyright")
            Else
                Return VisualStudioAssembly.AssemblyCopyright
            End If
        End Get
        Set(ByVal value As String)
            If Not IsSdkFormat Then
                VisualStudioAssembly.AssemblyCopyright = value
            Else
                SetProperty("Copyright", value)
            End If
        End Set
    End Property

    Public Property PackageId As String
        Get
            ' .NET Framework projects have no PackageId element, so the assembly name is used
            ' instead; the setter below writes nothing for them.
            If IsNetFramework Then
                Return AssemblyName
            Else
                Return Properties.GetChildValue("PackageId")
            End If
        End Get
        Set(value As String)
            If Not IsNetFramework Then
                SetProperty("PackageId", value)
            End If
        End Set
    End Property

    Public Property Authors As String
        Get
            ' For .NET Framework projects the company stands in for the authors, and the setter
            ' does nothing.
            If IsNetFramework Then
                Return Company
            Else
                Return Properties.GetChildValue("Authors")
            End If
        End Get
        Set(value As String)
            If Not IsNetFramework Then
                SetProperty("Authors", value)
            End If
        End Set
    End Property

    Public ReadOnly Property Trademark As String
        Get
            If IsSdkFormat Then
                Return Nothing
            Else
                Return VisualStudioAssembly.Trademark
            End If
        End Get
    End Property

    Public ReadOnly Property Description As String
        Get
            If IsNetFramework Then
                Return VisualStudioAssembly.AssemblyDescription
            Else
                Return Properties.GetChildValue("Description")
            End If
        End Get
    End Property

    Public ReadOnly Property PackageReleaseNotes As String
        Get
            Return Properties.GetChildValue("PackageReleaseNotes")
        End Get
    End Property

    Public ReadOnly Property PackageLicenseExpression As String
        Get
            Return Properties.GetChildValue("PackageLicenseExpression")
        End Get
    End Property

    Public ReadOnly Property PackageProjectUrl As String
        Get
            Return Properties.GetChildValue("PackageProjectUrl")
        End Get
    End Property

    Public ReadOnly Property RepositoryUrl As String
        Get
            Return Properties.GetChildValue("RepositoryUrl")
        End Get
    End Property

    Public ReadOnly Property RepositoryType As String
        Get
            Return Properties.GetChildValue("RepositoryType")
        End Get
    End Property

    Public ReadOnly Property PackageIcon As String
        Get
            Return Properties.GetChildValue("PackageIcon")
        End Get
    End Property

    Public ReadOnly Property AssemblyVersion As Version
        Get
            If IsNetFramework Then
                Return VisualStudioAssembly.AssemblyVersion
            Else
                Return Properties?.GetChildValue("AssemblyVersion").ConvertTo(Of Version)(Nothing)
            End If
        End Get
    End Property

    Public ReadOnly Property FileVersion As Version
        Get
            If IsNetFramework Then
                Return VisualStudioAssembly.AssemblyFileVersion
            Else
                Return Properties?.GetChildValue("FileVersion").ConvertTo(Of Version)(Nothing)
            End If
        End Get
    End Property

    Public ReadOnly Property ProductVersion As String
        Get
            If IsSdkFormat Then
                Return Properties?.GetChildValue("Version")
            Else
                ' The informational version is parsed as a Version; when that yields Nothing,
                ' FileVersion is used, and the result is returned as text.
                Return VisualStudioAssembly.AssemblyInformationalVersion.TryToVersion().IfIsNull(FileVersion)?.ToString()
            End If
        End Get
    End Property

    Public Sub SetProperty(name As String, value As String)
        ' The group is captured once because each read of Properties loads a new document; the
        ' element and the saved Document must be the same instance.
        Dim propertyGroup = Me.Properties
        Dim p = propertyGroup.GetChild(name)
        If p Is Nothing Then
            ' In an old-style file a name without the namespace would become an element outside
            ' the MSBuild namespace, which LINQ to XML writes with an empty xmlns declaration.
            If IsNetFramework Then
                p = propertyGroup.AddElement(Ns + name)
            Else
                p = propertyGroup.AddElement(name)
            End If
        End If
        p.Value = value
        ' The whole document is written back on every call, so several SetProperty calls mean
        ' several load and save cycles.
        propertyGroup.Document.Save(File)
    End Sub

    Public ReadOnly Property ApplicationIcon As String
        Get
            Return Properties?.GetChildValue("ApplicationIcon")
        End Get
    End Property

    Public ReadOnly Property AssemblyName As String
        Get
            Return Properties?.GetChildValue("AssemblyName")
        End Get
    End Property

    Public ReadOnly Property RootNamespace As String
        Get
            Return Properties?.GetChildValue("RootNamespace")
        End Get
    End Property

    Public ReadOnly Property IsTest As Boolean
        Get
            Return TestProjectType = "UnitTest" OrElse PackageReferences.Any(Function(p) p.Name = "MSTest.TestFramework")
        End Get
    End Property

    Public ReadOnly Property OutputType As String
        Get
            Return Properties.GetChildValue("OutputType")
        End Get
    End Property

    Public ReadOnly Property TestProjectType As String
        Get
            Return Properties.GetChildValue("TestProjectType")
        End Get
    End Property

    Public ReadOnly Property IsExecutable As Boolean
        Get
            Return EmptyIfNull(OutputType).IsIn("WinExe", "Exe")
        End Get
    End Property

    Public ReadOnly Property IsNetStandard As Boolean
        Get
            Return ProjectType = ProjectType.NetStandard
        End Get
    End Property

    Public ReadOnly Property IsNetCore As Boolean
        Get
            Return ProjectType = ProjectType.NetCore
        End Get
    End Property

    Public ReadOnly Property IsNetFramework As Boolean
        Get
            Return ProjectType = ProjectType.NetFramework
        End Get
    End Property

    Public Sub SetVersion(version As String)
        ' The text is converted to a Version first; if that yields Nothing the overload below
        ' throws.
        SetVersion(version.ConvertTo(Of Version)(Nothing))
    End Sub

    Public Sub SetVersion(version As Version)
        If version Is Nothing Then Throw New NotImplementedException
        ' .NET Framework projects keep versions in assembly attributes, so all three are set on
        ' VisualStudioAssembly; SDK projects get the same display string in FileVersion,
        ' AssemblyVersion and Version, each saved separately.
        If IsNetFramework Then
            VisualStudioAssembly.AssemblyFileVersion = version
            VisualStudioAssembly.AssemblyVersion = version
            VisualStudioAssembly.AssemblyInformationalVersion = version.ToString()
        Else
            Dim v = version.DisplayString
            SetProperty("FileVersion", v)
            SetProperty("AssemblyVersion", v)
            SetProperty("Version", v)
        End If
    End Sub

    Public Function AssembyFileName() As String
        Dim baseName = AssemblyName
        If baseName Is Nothing Then
            ' Without an AssemblyName no file name can be built, so an exception naming the
            ' project file is raised.
            Throw New SydadexException(String.Format(Literals.CouldNotDetermineTheAssemblyNameParameterBetweenParentheses, File.ToString))
        End If
        ' OutputType decides the extension: AssemblyName "Tool" with OutputType "WinExe" gives
        ' "Tool.exe", while "Library" or no OutputType gives "Tool.dll".
        Dim extension = If(IsExecutable, "exe", "dll")
        Return $"{baseName}.{extension}"
    End Function

    Public ReadOnly Property BuildDirectory As DirectoryInfo
        Get
            Return File.Directory.CombineDirectory("bin\SydadexDeploy")
        End Get
    End Property

    Public ReadOnly Property AllReferences As IEnumerable(Of VisualStudioProject)
        Get
            Dim result As New List(Of VisualStudioProject)
            ' This query is deferred, so each Contains call enumerates result as it stands at that
            ' moment and sees projects added earlier in the loop.
            Dim existingNames = result.Select(Function(i) i.AssemblyName)
            For Each project In ProjectReference
                If Not existingNames.Contains(project.AssemblyName) Then
                    result.Add(project)
                End If
                ' References are collected depth first and kept once per AssemblyName: if A
                ' references B and C and B also references C, C appears only once. The list is
                ' then sorted by assembly name.
                For Each reference In project.AllReferences
                    If Not existingNames.Contains(reference.AssemblyName) Then
                        result.Add(reference)
                    End If
                Next
            Next
            Return result.OrderBy(Function(v) v.AssemblyName)
        End Get
    End Property

    Public ReadOnly Property ToolsVersion As String
        Get
            Return File.ToXDocument.Root.GetAttributeValue("ToolsVersion")
        End Get
    End Property

    Public ReadOnly Property TargetFrameworks As IEnumerable(Of String)
        Get
            ' A single TargetFramework element takes precedence; otherwise the semicolon-separated
            ' TargetFrameworks value is split into its monikers.
            Dim singleFrameworktTarget = Properties.GetChildValue("TargetFramework")
            If singleFrameworktTarget IsNot Nothing Then
                Return {singleFrameworktTarget}
            Else
                Return EmptyIfNull(Properties.GetChildValue("TargetFrameworks")).Split(";")
            End If
        End Get
    End Property

    Public ReadOnly Property TargetFramework As String
        Get
            If IsSdkFormat Then
                Return TargetFrameworks.Join(";")
            Else
                ' Old-style projects combine the type description with TargetFrameworkVersion
                ' instead of listing monikers.
                Return ProjectType.DescriptionAttribute & " " & Properties.GetChildValue("TargetFrameworkVersion")
            End If
        End Get
    End Property

    Public ReadOnly Property MainColor As Color?
        Get
            ' Returns Nothing when no VisualStudioAssembly was created, which is the case for
            ' every project not classified as NetFramework.
            Return VisualStudioAssembly?.MainColor
        End Get
    End Property

    Public ReadOnly Property Info As String
        Get
            Dim sb = New StringBuilder
            sb.AppendLine(Name.Underlined)
            sb.AppendLine($"Directory: {File.Directory.Name}")
            sb.AppendLine($"File: {File.Name}")
            sb.AppendLine($"Target: {TargetFramework}")
            sb.AppendLine($"OutputType: {OutputType}")
            If TestProjectType IsNot Nothing Then
                sb.AppendLine($"TestProjectType: {TestProjectType}")
            End If
            sb.AppendLine($"AssemblyName: {AssemblyName}")
            sb.AppendLine($"Product: {Product}")
            sb.AppendLine($"Description: {Description}")
            sb.AppendLine($"Company: {Company}")
            sb.AppendLine($"RootNamespace: {RootNamespace}")
            sb.AppendLine($"Copyright: {Copyright}")
            sb.AppendLine($"ApplicationIcon: {ApplicationIcon}")
            sb.AppendLine($"Type: {ProjectType.DescriptionAttribute}")
            sb.AppendLine("References:")
            For Each reference In AllReferences
                ' Each reference is written indented with its file name and type; AssembyFileName
                ' throws for a reference whose AssemblyName is missing.
                sb.AppendLine($"{reference.AssembyFileName} ({reference.ProjectType.DescriptionAttribute})".Tabulado)
            Next
            sb.AppendLine()
            Return sb.ToString()
        End Get
    End Property

    Public ReadOnly Property PackageReferences As IEnumerable(Of PackageReference)
        Get
            ' Package references are searched under the root (the parent of the first
            ' PropertyGroup). Every match has the same element name, so OrderBy, which is stable,
            ' leaves them in document order. Include supplies Name and the Version attribute
            ' supplies Version.
            Return Properties.Parent.DescendantsNamed("PackageReference").OrderBy(Function(e) e.Name).Select(Function(e) New PackageReference With {.Name = e.GetAttribute("Include"), .Version = e.GetAttribute("Version")}).ToList
        End Get
    End Property

    ''' <summary>
    ''' Holds the Include and Version attribute values of one PackageReference element as plain
    ''' text.
    ''' </summary>
    Public Class PackageReference
        Public Property Name As String
        Public Property Version As String
    End Class

    ''' <summary>
    ''' Being an iterator, this reads the file and resolves paths only when enumerated. Include
    ''' paths are sorted, resolved against the project directory, and a missing file throws at that
    ''' point, after earlier projects have already been yielded.
    ''' </summary>
    Public ReadOnly Iterator Property ProjectReference As IEnumerable(Of VisualStudioProject)
        Get
            Dim result As New List(Of String)
            result = (From n In File.ToXDocument().SelectNodes("ProjectReference")
                      Select n, name = n.Attribute("Include").Value
                      Order By name
                      Select name).ToList
            For Each i In result
                Dim fi = File.Directory.Combine(i)
                If Not fi.Exists Then
                    Throw New SydadexException(String.Format(Literals.NotExistsColonParameter, fi.ToString))
                End If
                Yield New VisualStudioProject(fi)
            Next
        End Get
    End Property

    Public ReadOnly Iterator Property AllPackageReferences As IEnumerable(Of PackageReference)
        Get
            Dim result = PackageReferences.ToList
            ' References of every referenced project are added recursively, so the list can hold
            ' the same package several times.
            result.AddRange(ProjectReference.SelectMany(Function(p) p.AllPackageReferences))
            Dim previousName As String = String.Empty
            ' After sorting by name only the first entry of each run of equal names is kept. The
            ' stable sort puts this project's own entries first, so its version wins over a
            ' referenced project's. Because VB treats Nothing and String.Empty as equal, entries
            ' without an Include name are dropped.
            For Each i In (From p In result Order By p.Name).ToList
                If i.Name = previousName Then Continue For
                Yield i
                previousName = i.Name
            Next
        End Get
    End Property

    Public ReadOnly Property IsOfficialProject As Boolean
        Get
            ' A project counts as official only when Company equals a fixed string, the file name
            ' does not start with Demo or Dummy, and the containing folder is not Debug, bin,
            ' Release or Build; And evaluates every condition.
            Return Company = "Sydadex Business Intelligence" And Not File.Name.StartsWith("Demo") And Not File.Name.StartsWith("Dummy") And Not File.Directory.Name.IsIn("Debug", "bin", "Release", "Build")
        End Get
    End Property

    Public ReadOnly Property IsWebProject As Boolean
        Get
            ' True only when the root's sdk attribute names the web SDK exactly.
            Return Sdk = "Microsoft.NET.Sdk.Web"
        End Get
    End Property

End Class
