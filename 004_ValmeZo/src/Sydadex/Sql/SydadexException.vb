Namespace Global.Sydadex.Sql

    ''' <summary>
    ''' An error the product raises on purpose: its message is meant for the user. When
    ''' ShowInnerExceptionMessage is set, the message of the inner exception is shown below it.
    ''' </summary>
    Public Class SydadexException
        Inherits Exception

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(message As String)
            MyBase.New(message)
        End Sub

        Public Sub New(message As String, innerException As Exception)
            Me.New(message, innerException, True)
        End Sub

        Public Sub New(message As String, innerException As Exception, showInnerExceptionMessage As Boolean)
            MyBase.New(message, innerException)
            Me.ShowInnerExceptionMessage = showInnerExceptionMessage
        End Sub

        ''' <summary>
        ''' Wraps an exception keeping its message as this one's.
        ''' </summary>
        Public Sub New(innerException As Exception, showInnerExceptionMessage As Boolean)
            Me.New(innerException?.Message, innerException, showInnerExceptionMessage)
        End Sub

        Public ReadOnly Property ShowInnerExceptionMessage As Boolean

        ''' <summary>
        ''' Extra text for the detailed report of the error (see ExtensionesDeException.AdditionalInfo).
        ''' </summary>
        Public Overridable ReadOnly Property AdditionalInfo As String
            Get
                Return Nothing
            End Get
        End Property

    End Class

End Namespace
