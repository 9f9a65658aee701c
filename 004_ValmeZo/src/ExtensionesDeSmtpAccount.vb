' Turns a mail configuration into System.Net.Mail values: credentials from the username and
' password, and a sender address whose display name has engine replacements applied.
Imports System.Net
Imports System.Net.Mail

Public Module ExtensionesDeSmtpAccount

    <Runtime.CompilerServices.Extension>
    Public Function NetworkCredentials(account As MailConfiguration) As NetworkCredential
        ' No username means no credentials even if a password is set, and a null or empty password
        ' becomes String.Empty.
        If account?.Username Is Nothing Then
            Return Nothing
        ElseIf String.IsNullOrEmpty(account.Password) Then
            Return New NetworkCredential(account.Username, String.Empty)
        Else
            Return New NetworkCredential(account.Username, account.Password)
        End If
    End Function

    <Runtime.CompilerServices.Extension>
    Public Function FromMailAdress(MailAccount As MailConfiguration, engine As EngineContext) As MailAddress
        Dim displayName = MailAccount?.DisplayName?.ApplyReplacements(engine)
        Return MailAccount?.FromAddress.ToMailAddress(displayName)
    End Function

End Module
