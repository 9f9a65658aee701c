''' <summary>
''' A message for the user, shown by the IMessageBox of the program (or thrown while testing):
''' its text, its kind, the exception behind it and the buttons a question offers.
''' </summary>
Public Class Message

    ''' <summary>
    ''' The text shown to the user.
    ''' </summary>
    Public Property Text As String

    Public Property MessageType As MessageType

    ''' <summary>
    ''' The exception behind the message, or Nothing.
    ''' </summary>
    Public Property Excepcion As Exception

    ''' <summary>
    ''' Extra text shown below the message (details, hints), or Nothing.
    ''' </summary>
    Public Property AdditionalInformation As String

    ''' <summary>
    ''' A question that also offers Cancel.
    ''' </summary>
    Public Property Cancelable As Boolean

    ''' <summary>
    ''' A cancelable question that also offers No (otherwise only Yes and Cancel).
    ''' </summary>
    Public Property MostrarNo As Boolean = True

    Public Sub New(msg As String, type As MessageType, Optional cancelable As Boolean = False, Optional mostrarNo As Boolean = True)
        Me.Text = msg
        Me.MessageType = type
        Me.Cancelable = cancelable
        Me.MostrarNo = mostrarNo
    End Sub

    ''' <summary>
    ''' An error message with its own text and the exception that caused it.
    ''' </summary>
    Public Sub New(msg As String, ex As Exception)
        Me.New(msg, MessageType.Error)
        Me.Excepcion = ex
    End Sub

    ''' <summary>
    ''' An error message whose text is the effective message of the exception.
    ''' </summary>
    Public Sub New(ex As Exception)
        Me.New(ex?.EfectiveMessage, ex)
    End Sub

    ''' <summary>
    ''' The text, then (each on its own paragraph) the effective message of the exception when
    ''' the text is not already that message, the additional info of its SydadexExceptions and
    ''' this message's AdditionalInformation.
    ''' </summary>
    Public ReadOnly Property FullMessage As String
        Get
            Dim parts As New List(Of String)
            If Not String.IsNullOrWhiteSpace(Text) Then parts.Add(Text.Trim)
            If Excepcion IsNot Nothing Then
                Dim exMessage = Excepcion.EfectiveMessage?.Trim
                If Not String.IsNullOrEmpty(exMessage) AndAlso Not parts.Contains(exMessage) Then parts.Add(exMessage)
                Dim info = Excepcion.AdditionalInfo
                If Not String.IsNullOrEmpty(info) Then parts.Add(info)
            End If
            If Not String.IsNullOrWhiteSpace(AdditionalInformation) Then parts.Add(AdditionalInformation.Trim)
            Return String.Join(Environment.NewLine & Environment.NewLine, parts)
        End Get
    End Property

    Public Overrides Function ToString() As String
        Return FullMessage
    End Function

End Class
