' Describes an external program that a dashboard can launch, with its arguments and working
' directory; GetExecutableFile turns Executable into a file.
Imports Sydadex.Sql
Imports System.Runtime.CompilerServices

<SDL("CUSTOM DASHBOARD ACTION")>
Public Class CustomDashboardAction

	Public Property Name As String

	Public Property Description As String

	Public Property Executable As String
	''' <summary>
	''' Arguments for the program or empty if nothing
	''' </summary>
	Public Property Arguments As String
	''' <summary>
	''' Workingdirectory
	''' </summary>
	Public Property ExecutionDirectory As IO.DirectoryInfo

	Public Function GetExecutableFile() As IO.FileInfo
		If Executable.IsNullOrEmpty Then
			Return Nothing
		Else
			' A rooted path is used as given, while a bare name such as "tool.exe" is looked up
			' through Files.FindExecutable.
			If IO.Path.IsPathRooted(Executable) Then
				Return Executable.ToFileInfo
			Else
				Return Files.FindExecutable(Executable)
			End If
		End If
	End Function
End Class
