Namespace Global.Sydadex.Sql

    ''' <summary>
    ''' The password given does not open the encrypted text (Decrypt with a wrong password).
    ''' </summary>
    Public Class BadPasswordException
        Inherits SydadexException

        Public Sub New(innerException As Exception)
            MyBase.New("The password is not correct.", innerException, False)
        End Sub

    End Class

End Namespace
