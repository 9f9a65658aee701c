' Stand-in for Amazon.SimpleEmail.Model (AWSSDK.SimpleEmail): the SendEmail request and response.
Namespace Amazon.SimpleEmail.Model

    ''' <summary>
    ''' Unlike the SDK's Content, which also has a Charset property, this stub holds only Data.
    ''' </summary>
    Public Class Content
        Public Property Data As String
    End Class

    Public Class Body
        Public Property Text As Content
        Public Property Html As Content
    End Class

    Public Class Message
        Public Property Subject As Content
        Public Property Body As Body
    End Class

    Public Class Destination
        Public Property ToAddresses As List(Of String)
        Public Property CcAddresses As List(Of String)
        Public Property BccAddresses As List(Of String)
    End Class

    Public Class SendEmailRequest
        ''' <summary>The sender: "address" or "Display Name &lt;address&gt;".</summary>
        Public Property Source As String
        Public Property Destination As Destination
        Public Property ReplyToAddresses As List(Of String)
        Public Property Message As Message
    End Class

    Public Class SendEmailResponse
        Public Property MessageId As String
        Public Property HttpStatusCode As Net.HttpStatusCode
    End Class

End Namespace
