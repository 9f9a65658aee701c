Imports System.Runtime.CompilerServices

Namespace Global.Sydadex.Sql

    ''' <summary>
    ''' Release versions: the next one steps up the build number. (No function named Version
    ''' here: in a namespace the projects import it would hide the type Version in expressions.)
    ''' </summary>
    Public Module ExtensionesDeVersion

        ''' <summary>
        ''' The version after this one: the same major and minor, the build number plus one
        ''' (1.2 gives 1.2.1, 1.2.3 gives 1.2.4); 0.0.1 after no version.
        ''' </summary>
        <Extension>
        Public Function NextVersion(version As Version) As Version
            If version Is Nothing Then Return New Version(0, 0, 1)
            Return New Version(version.Major, version.Minor, Math.Max(version.Build, 0) + 1)
        End Function

    End Module

End Namespace
