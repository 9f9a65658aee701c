' Holds SMTP account settings and checks them. IsValid only requires a host and a non-zero port.
' TestSmtpAccount first runs TestSmtpConnection, a raw socket exchange that expects a 220
' greeting, a 250 reply to HELO and, with SSL, a 220 reply to STARTTLS. Only then does it send a
' test mail from Username to itself through SmtpClient, turning each failure into an
' ExecutionResult with a localized message.
Imports System.Net.Mail
Imports System.Net
Imports Sydadex.Sql
Imports System.Threading
Imports System.Net.Sockets

<SDL("MAIL CONFIGURATION", SerializationModes.Xml), ObsoleteName("SMTP ACCOUNT")>
Public Class MailConfiguration

    <DontSerializeEmpty>
    Public Property DisplayName As String

    <DontSerializeEmpty>
    Public Property FromAddress As String

    <DontSerializeDefaultValue, DefaultValue("")>
    Public Property Host As String

    <DontSerializeDefaultValue, DefaultValue(0)>
    Public Property Port As Integer

    <DontSerializeDefaultValue, DefaultValue("")>
    Public Property Username As String

    <DontSerializeDefaultValue, DefaultValue("")>
    Public Property Password As String

    <DontSerializeDefaultValue, DefaultValue(False)>
    Public Property IsSsl As Boolean

    Public Function IsValid() As Boolean
        Return Not (Host.IsNullOrEmptyOrSpaces) AndAlso Port <> 0
    End Function

    Public Function SmtpClient() As SmtpClient
        Dim sc = New SmtpClient With {
            .Host = Host,
            .Port = Port,
            .EnableSsl = IsSsl,
            .DeliveryMethod = SmtpDeliveryMethod.Network,
            .UseDefaultCredentials = (Me.NetworkCredentials Is Nothing),
            .Credentials = Me.NetworkCredentials
        }
        Return sc
    End Function

    Public Function TestSmtpAccount() As ExecutionResult
        If TestSmtpConnection() Then

            ' A username is needed because it serves as both the sender and the recipient of the
            ' test mail.
            If Username.IsNullOrEmpty Then
                Return New ExecutionResult(Language.Literals.TheUserNameMustBeEntered, ExecutionResultType.Error)

            Else
                Try
                    Using client = Me.SmtpClient, message = New MailMessage()
                        message.From = Username.ToMailAddress(Nothing)
                        message.Subject = "Test email"
                        message.Body = "Test email body"
                        message.To.Add(Username)
                        client.Send(message)
                        Return New ExecutionResult(Language.Literals.AllAccountDataCorrectlyEvaluated, ExecutionResultType.Correct)
                    End Using
                Catch ex As SmtpException
                    ' A StartTLS-required status is reported as a warning, while any other SMTP
                    ' error becomes an error that includes the exception text.
                    If ex.StatusCode = SmtpStatusCode.MustIssueStartTlsFirst Then
                        Return New ExecutionResult(Language.Literals.TestsSmtpAccountWrongCredentialsMessage, ExecutionResultType.Warning)
                    Else
                        Return New ExecutionResult(Language.Literals.AnUnidentifiedErrorOccurredWhileSendingTheTestEmail & vbCrLf & vbCrLf & ex.Message, ExecutionResultType.Error)
                    End If
                Catch ex As Exception
                    Return New ExecutionResult(Language.Literals.AnUnidentifiedErrorOccurredWhileSendingTheTestEmail & vbCrLf & vbCrLf & ex.Message, ExecutionResultType.Error)
                End Try
            End If

        Else
            Return New ExecutionResult(Language.Literals.CouldNotConnectMailServerCheckFieldAndRetry, ExecutionResultType.Error)
        End If
    End Function

    Public Function TestSmtpConnection() As Boolean
        Try
            Dim hostEntry As IPHostEntry = Dns.GetHostEntry(Host)
            ' Only the first resolved address is tried.
            Dim ipEndPoint As New IPEndPoint(hostEntry.AddressList(0), Port)

            Using connection As New Socket(ipEndPoint.AddressFamily, SocketType.Stream, ProtocolType.Tcp)
                connection.Connect(ipEndPoint)

                If Not CheckResponse(connection, 220) Then
                    Return False
                End If

                SendData(connection, String.Format("HELO {0}", Dns.GetHostName()) & vbCrLf)
                If Not CheckResponse(connection, 250) Then
                    Return False
                End If

                ' The STARTTLS reply is only checked for 220; no TLS handshake follows before the
                ' socket is disposed.
                If IsSsl Then
                    SendData(connection, "STARTTLS" & vbCrLf)

                    If Not CheckResponse(connection, 220) Then
                        connection.Close()
                        Return False
                    End If
                End If

                Return True
            End Using
        Catch ex As Exception
            Return False
        End Try
    End Function

    Private Shared Sub SendData(socket As Socket, data As String)
        Dim byteData As Byte() = Text.Encoding.ASCII.GetBytes(data)
        socket.Send(byteData, 0, byteData.Length, SocketFlags.None)
    End Sub

    Private Shared Function CheckResponse(socket As Socket, expectedCode As Integer) As Boolean
        Dim startDate = Date.Now

        ' Polls every 100 ms and gives up with False once SecondsElapsed reports more than 10.
        While socket.Available = 0
            If startDate.SecondsElapsed(2) > 10 Then
                Return False
            End If
            Thread.Sleep(100)
        End While

        Dim responseData(1023) As Byte
        socket.Receive(responseData, 0, socket.Available, SocketFlags.None)
        ' The whole 1024-byte buffer is decoded, but only the first three characters are used. For
        ' example, "250 ok" gives 250. A non-numeric prefix makes Convert throw, and
        ' TestSmtpConnection catches that.
        Dim response As String = Text.Encoding.ASCII.GetString(responseData)
        Dim responseCode As Integer = Convert.ToInt32(response.Substring(0, 3))

        If responseCode = expectedCode Then
            Return True
        Else
            Return False
        End If
    End Function

End Class
