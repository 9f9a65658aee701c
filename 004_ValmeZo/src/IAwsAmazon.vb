' AWS helpers: build an IAmazonKey from a key pair, send SES mail, or send a message with an
' optional exception.
Imports System.Net.Mail

Public Interface IAwsAmazon

    Sub TrySendMessageSydadex(subject As String, body As String, Optional ex As Exception = Nothing)

    Function CreateAmazonKey(accessKey As String, secretKey As String) As IAmazonKey

    Sub SendSesMail(message As MailMessage)

End Interface
