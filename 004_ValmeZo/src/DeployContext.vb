' Reads the deploy settings for the current machine from a file named after the computer in the
' deploy folder. If the file is absent, it fails with a localized exception naming the full path.
Imports Sydadex.Sql
Public Class DeployContext

    Public Shared ReadOnly Property Enviroment As DeployEnvironment
        Get
            ' {TelviZo}\deploy\{ComputerName}.enviroment.txt
            Dim enviromentFile = "{git:TelviZo}/deploy".ToDirectoryInfo.Combine(Device.ComputerName & ".enviroment", FileExtensions.txt)

            ' Each read of the property checks for and parses the file again; nothing is cached.
            If Not enviromentFile.Exists Then Throw New SydadexException(String.Format(Language.Literals.TheEnvironmentFileDoesNotExists, enviromentFile.FullName))

            Return enviromentFile.SydadexXmlHeader(Of DeployEnvironment)()
        End Get
    End Property

End Class
