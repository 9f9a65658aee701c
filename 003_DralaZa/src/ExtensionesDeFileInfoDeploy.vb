' Extension methods that classify project files by reading them as XML and checking framework
' markers, and that check or apply code signatures on files. Each project check reaches its XML
' through TryReadXmlDocument and null-conditional access, so when that gives Nothing the check
' returns False. IsSigned runs the signtool from DeployContext.Enviroment with verify /pa and
' looks for its success text, while Sign hands the work to SignAction.
Imports ValmeZo
Imports Sydadex.Sql

Public Module ExtensionesDeFileInfoDeploy

    <Runtime.CompilerServices.Extension>
    Public Function IsNetFramework(projectFile As IO.FileInfo) As Boolean

        ' True only when TryGet finds something at this path; TargetFrameworkVersion is the
        ' property classic .NET Framework project files declare.
        Dim xml = projectFile.TryReadXmlDocument()?.TryGet("Project/{TargetFrameworkVersion}")

        Return Not xml Is Nothing

    End Function

    <Runtime.CompilerServices.Extension>
    Public Function IsNetSdk(projectFile As IO.FileInfo) As Boolean

        Dim xml = projectFile.TryReadXmlDocument()?.Root

        ' Looks for an sdk attribute on the root element, as SDK-style project roots carry.
        Return Not xml Is Nothing AndAlso xml.HasAttribute("sdk")

    End Function

    <Runtime.CompilerServices.Extension>
    Public Function IsNetStandard(projectFile As IO.FileInfo) As Boolean

        Dim vars = projectFile.TryReadXmlDocument()?.Root.GetChild("PropertyGroup")

        ' Only an exact netstandard2.0 value in TargetFramework counts; another version, or a
        ' TargetFrameworks list, gives False.
        Return vars?.GetChildValue("TargetFramework") = "netstandard2.0"

    End Function

    <Runtime.CompilerServices.Extension>
    Public Function IsNetCore(projectFile As IO.FileInfo) As Boolean

        Dim vars = projectFile.TryReadXmlDocument()?.Root.GetChild("PropertyGroup")

        ' EmptyIfNull turns a missing value into an empty string so StartsWith returns False
        ' instead of failing; netcoreapp3.1 gives True, net6.0 gives False.
        Return (vars?.GetChildValue("TargetFramework")).EmptyIfNull().StartsWith("netcoreapp")

    End Function

    <Runtime.CompilerServices.Extension>
    Public Function IsSigned(file As IO.FileInfo, engine As EngineContext) As Boolean

        Dim env = DeployContext.Enviroment

        ' Fails with the tool path before the Try below, so a missing signtool is not reported as
        ' an unsigned file.
        If Not env.Signtool.Exists Then Throw New IO.FileNotFoundException(env.Signtool.FullName)

        Dim cmd = {
            "verify",
            "/pa",
            file.FullName.EntrecomillaDoble()
        }

        Try
            ' Any exception while running the tool is reported as not signed.
            Return env.Signtool.Start(cmd, engine).Contains("Successfully verified")
        Catch ex As Exception
            Return False
        End Try

    End Function

    <Runtime.CompilerServices.Extension>
    Public Function NiceName(file As IO.DirectoryInfo) As String
        ' Wraps the path in double quotes so paths with spaces survive as one command-line
        ' argument.
        Return String.Format("""{0}""", file.FullNiceName)
    End Function

    <Runtime.CompilerServices.Extension>
    Public Function NiceName(file As IO.FileInfo) As String
        Return String.Format("""{0}""", file.FullNiceName)
    End Function


    <Runtime.CompilerServices.Extension>
    Public Sub Sign(file As IO.FileInfo, certificate As String)
        Call New SignAction(file, certificate).Execute(file.EngineContext(Nothing))
    End Sub


End Module
