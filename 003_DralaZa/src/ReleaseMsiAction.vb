Imports System.IO
Imports ValmeZo
Imports Sydadex.Sql

''' <summary>
''' A release of a project as an MSI setup (RELEASE MSI): the project release in MSI mode.
''' </summary>
<SDL("RELEASE MSI")>
Public Class ReleaseMsiAction
    Inherits ReleaseProjectAction
    Implements IReleaseMsiAction

    ''' <summary>
    ''' The mode is fixed at construction, so the inherited release logic runs in MSI mode from the
    ''' start.
    ''' </summary>
    Public Sub New()
        ReleaseMode = ReleaseMode.MSI
    End Sub

    ''' <summary>
    ''' These private members implement IReleaseMsiAction by forwarding to the inherited
    ''' ProjectFile, CompanyConfiguration and UpgradeCode. Values set through the interface and
    ''' through the base class therefore read and write the same properties.
    ''' </summary>
    Private Property MsiProjectFile As FileInfo Implements IReleaseMsiAction.ProjectFile
        Get
            Return ProjectFile
        End Get
        Set(value As FileInfo)
            ProjectFile = value
        End Set
    End Property

    Private Property MsiCompanyConfiguration As FileInfo Implements IReleaseMsiAction.CompanyConfiguration
        Get
            Return CompanyConfiguration
        End Get
        Set(value As FileInfo)
            CompanyConfiguration = value
        End Set
    End Property

    Private Property MsiUpgradeCode As String Implements IReleaseMsiAction.UpgradeCode
        Get
            Return UpgradeCode
        End Get
        Set(value As String)
            UpgradeCode = value
        End Set
    End Property

End Class
