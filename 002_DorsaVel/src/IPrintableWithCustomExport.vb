' Lets a printable report which export types it handles itself, and run those exports into a given
' file.
Imports System.IO

Public Interface IPrintableWithCustomExport
    Function IsCustomPrintableForType(ByVal exportType As ExportTypes) As Boolean
    Sub CustomExport(ByVal exportType As ExportTypes, ByVal file As FileInfo)
End Interface
