' Sends mail through an Amazon SES action and builds administrator notices. The admin address is
' decrypted each time AdminMail is read. A notice's body gets the exception's full message
' appended after two blank lines, and nothing is sent while the current domain is in testing. The
' class also wraps an access and secret key pair into an AmazonKey.
Imports System.Net.Mail
Imports System.Text
Imports Amazon.SimpleEmail.Model
Imports ValmeZo
Imports Sydadex.Sql

Public Class AwsAmazon
    Implements IStatic
    Implements IAwsAmazon

    Private Sub SendSesMail(ByVal message As MailMessage) Implements IAwsAmazon.SendSesMail
        Call (New AmazonSimpleMailAction With {.Message = message}).ExecuteDefault()
    End Sub

    Public Shared ReadOnly Property AdminMail As String
        Get
            Return "sg/F6Ia+TxcLkfd+mqOPVrfk5vxYY1Do".Decrypt(Nothing)
        End Get
    End Property

    'Esta función envía un mail con asunto, cuerpo y excepción al mail del administrador.
    Private Sub TrySendMessageSydadex(subject As String, body As String, Optional ex As Exception = Nothing) Implements IAwsAmazon.TrySendMessageSydadex

        ' Any exception raised while the message is built or sent ends in the empty catch, so
        ' callers of this notifier never see it.
        Try

            Dim sb As New StringBuilder
            sb.AppendLine(body)

            If ex IsNot Nothing Then
                sb.AppendLine()
                sb.AppendLine()
                sb.AppendLine(ex.FullMessage)
            End If

            If Not CurrentDomain.IsTesting Then
                AdminMail.ToMailAddress(Nothing).SendMail(subject, sb.ToString())
            End If

        Catch innerEx As Exception
        End Try

    End Sub

    Private Function CreateAmazonKey(ByVal accessKey As String, ByVal secretKey As String) As IAmazonKey Implements IAwsAmazon.CreateAmazonKey
        Return New AmazonKey With {
            .AccessKey = accessKey,
            .SecretKey = secretKey}

    End Function


End Class
