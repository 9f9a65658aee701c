Imports System.Security.Cryptography

Namespace Global.Sydadex.Sql

    ''' <summary>
    ''' Random identifiers and codes.
    ''' </summary>
    Public MustInherit Class Maths
        Implements IStatic

        Private Const Base62 As String = "0123456789ABCDEFGHIJKLMNOPQRSTUVWXYZabcdefghijklmnopqrstuvwxyz"

        ''' <summary>
        ''' A random identifier of that many letters and digits (62 symbols a character, from a
        ''' cryptographic generator): 8 characters give about 47 bits.
        ''' </summary>
        Public Shared Function CreateGuid(length As Integer) As String
            Return RandomNumberGenerator.GetString(Base62, length)
        End Function

        ''' <summary>
        ''' The identifier of this run of the program (12 letters and digits), the same for all
        ''' that it records.
        ''' </summary>
        Public Shared ReadOnly Property SessionGuid As String = CreateGuid(12)

        ''' <summary>
        ''' A random code of that many letters and digits, fit for an address or a password.
        ''' </summary>
        Public Shared Function RandomPassword(length As Integer) As String
            Return RandomNumberGenerator.GetString(Base62, length)
        End Function

    End Class

End Namespace
