Namespace Global.Crono.Sql

    ''' <summary>
    ''' The old name of SydadexException.
    ''' </summary>
    Public Class CronoException
        Inherits Sydadex.Sql.SydadexException

        ''' <summary>
        ''' Hands every argument unchanged to the SydadexException constructor of the same shape, so
        ''' any handler for SydadexException also catches a CronoException.
        ''' </summary>
        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(message As String)
            MyBase.New(message)
        End Sub

        Public Sub New(message As String, innerException As Exception)
            MyBase.New(message, innerException)
        End Sub

        ''' <summary>
        ''' The flag is passed on as given; what it changes is decided by the base class.
        ''' </summary>
        Public Sub New(message As String, innerException As Exception, showInnerExceptionMessage As Boolean)
            MyBase.New(message, innerException, showInnerExceptionMessage)
        End Sub

        ''' <summary>
        ''' No message argument here: only the inner exception and the flag reach the base
        ''' constructor.
        ''' </summary>
        Public Sub New(innerException As Exception, showInnerExceptionMessage As Boolean)
            MyBase.New(innerException, showInnerExceptionMessage)
        End Sub

    End Class

End Namespace
