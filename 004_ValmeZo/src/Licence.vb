' Holds the licence holder's details and expiry data, decides whether the licence has lapsed,
' saves itself through LicenceConfiguration and checks a key's format without needing an instance.
Imports System.Text.RegularExpressions
Imports Sydadex.Sql

Public Class Licence
    Implements ILicenceInformation

    Public Property ExpirationDate As Date = New Date(2100, 1, 1) Implements ILicenceInformation.ExpirationDate
    Public Property Company As String Implements ILicenceInformation.Company
    Public Property Country As String Implements ILicenceInformation.Country
    Public Property City As String Implements ILicenceInformation.City
    Public Property LicenceKey As String Implements ILicenceInformation.LicenceKey
    Public Property Mail As String Implements ILicenceInformation.Mail
    Public Property Name As String Implements ILicenceInformation.Name
    Public Property IsExpired As Boolean = False Implements ILicenceInformation.IsExpired
    Public Property ServerName As String Implements ILicenceInformation.ServerName

    ''' <summary>
    ''' IsExpired wins outright; otherwise the licence lapses only when today is strictly after
    ''' ExpirationDate.
    ''' </summary>
    Public Function EstaCaducada() As Boolean
        Return If(IsExpired, True, Today > ExpirationDate)
    End Function

    Public Sub SaveLicence()
        LicenceConfiguration.SaveLicence(Me)
    End Sub

    ''' <summary>
    ''' Valida que la licencia tiene el formato correcto.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function IsValidKeyFormat(licenceKey As String) As Boolean
        ' Three dash-separated groups of four characters from 1-9 and upper-case A-Z, so
        ' "ABCD-EFGH-JKLM" fits but a zero or lower case does not.
        Dim regxp As String = "^[1-9A-Z]{4}-[1-9A-Z]{4}-[1-9A-Z]{4}$"
        ' The letter O is refused as well, and the key hashed with MD5 twice must start with "AA".
        Return Regex.IsMatch(licenceKey, regxp) _
                AndAlso Not licenceKey.Contains("O") AndAlso
                licenceKey.MD5.MD5.StartsWith("AA")
    End Function

End Class
