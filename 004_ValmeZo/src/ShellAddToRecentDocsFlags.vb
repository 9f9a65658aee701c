' Wraps Shell32's SHAddToRecentDocs, whose file argument marshals as an ANSI string, matching the
' Path flag value 2.
Imports System.Runtime.InteropServices


Public Module Recientes
    <Flags()>
    Public Enum ShellAddToRecentDocsFlags
        Pidl = &H1&
        Path = &H2&
    End Enum

    Declare Sub SHAddToRecentDocs Lib "Shell32.dll" Alias "SHAddToRecentDocs" (ByVal flags As ShellAddToRecentDocsFlags, <MarshalAs(UnmanagedType.LPStr)> ByVal file As String)
End Module
