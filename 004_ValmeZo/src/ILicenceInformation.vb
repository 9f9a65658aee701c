''' <summary>
''' Licence data, including the key, holder details, expiry and server name, marked
''' Sql.SerializeEncryptedAttrribute at type level. IsExpired and ExpirationDate are separate
''' settable properties.
''' </summary>
<Sql.SDL("LICENCE")>
<Sql.SerializeEncryptedAttrribute>
Public Interface ILicenceInformation
    Property LicenceKey As String
    Property Name As String
    Property Company As String
    Property Country As String
    Property City As String
    Property IsExpired As Boolean
    Property ExpirationDate As Date
    Property Mail As String
    Property ServerName As String
End Interface
