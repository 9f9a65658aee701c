Imports System.IO

Imports Sydadex.Sql
Imports ValmeZo

''' <summary>
''' Declares an MSI release action's settings: project file, company configuration file, and upgrade
''' code.
''' </summary>
<SDL("RELEASE MSI")>
Friend Interface IReleaseMsiAction

    Property ProjectFile As FileInfo
    Property CompanyConfiguration As FileInfo

    Property UpgradeCode As String

End Interface
