' Extension methods that mask machine-specific parts of text, such as the computer name, the
' Windows user name, the project folder and drive letters. This lets text output be compared
' across machines.
Imports System.Runtime.CompilerServices
Imports Crono.Sql

Module ExtensionesForTest
    <Extension()>
    Function RemoveMachineName(text As String) As String
        Return text.Replace(Device.ComputerName, "[MACHINE]")
    End Function

    <Extension()>
    Function RemoveUserName(text As String) As String
        Return text.Replace(CurrentDomain.WindowsUserName, "[USERNAME]")
    End Function

    <Extension()>
    Function RemoveUnitDrives(text As String) As String
        Dim defaultProject As String = "{git:TelviZo}"

        Dim old = text

        ' The project path is replaced by its token before the drive letters are. Otherwise "C:\"
        ' inside that path would first become "XX:\", and the full path would no longer match.
        text = text.Replace(defaultProject.ToDirectoryInfo.FullName, defaultProject)
        For Each d In New String() {"C:\", "D:\"}
            text = text.Replace(d, "XX:\")
        Next
        text = text.Replace("Github", "GitHub")
        ' This throws when none of the replacements changed the text, so calling it on text with
        ' nothing to mask counts as an error.
        If old = text Then Throw New CronoException(Language.Literals.UnneededCallExceptionMessage)
        Return text
    End Function

End Module
