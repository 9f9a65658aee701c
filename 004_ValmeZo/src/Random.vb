''' <summary>
''' Crea cadenas aleatorias
''' </summary>
Public MustInherit Class Random : Implements Sydadex.Sql.IStatic

    Private Const Alphabet As String = "ABCDEFGHIJKLMNOPQRSTUVWXYZ"

    Private Shared Rdm As New System.Random(Convert.ToInt32(Date.Now.Ticks And Integer.MaxValue))

    Public Shared Function NextInteger(maxValue As Integer) As Integer
        ' Positive bounds use the cryptographic generator, giving 0 to maxValue - 1. Other bounds
        ' go to the shared System.Random, where 0 yields 0 and a negative bound throws.
        If maxValue <= 0 Then Return Rdm.Next(maxValue)
        Return System.Security.Cryptography.RandomNumberGenerator.GetInt32(maxValue)
    End Function

    Public Shared Function NextInteger(minValue As Integer, maxValue As Integer) As Integer
        ' An empty or inverted range goes to System.Random, where equal bounds return minValue and
        ' inverted bounds throw.
        If minValue >= maxValue Then Return Rdm.Next(minValue, maxValue)
        Return System.Security.Cryptography.RandomNumberGenerator.GetInt32(minValue, maxValue)
    End Function

    Public Shared Function NextLetter() As Char
        ' The index runs from 0 to 25, one per letter of Alphabet.
        Dim IndiceLetra As Integer = NextInteger(Alphabet.Length)
        Return Alphabet.ElementAt(IndiceLetra)
    End Function

    Public Shared Function NextBoolean() As Boolean
        Return Rdm.NextDouble > 0.5
    End Function

    Public Shared Function NextLetterOrNumber() As Char

        If NextBoolean() Then
            ' The upper bound is exclusive, so the digits produced are 1 to 8.
            Return NextInteger(1, 9).ToString
        Else
            Return NextLetter()
        End If
    End Function

    Public Shared Function GenerateLicenceKey() As String
        Dim PosibleKey As String = String.Empty

        ' Builds 12 characters in groups of four joined by hyphens, such as ABC1-D2EF-3GHI, and
        ' rebuilds until Licence.IsValidKeyFormat accepts the result.
        Do While Not Licence.IsValidKeyFormat(PosibleKey)
            Dim StringBuilder As New System.Text.StringBuilder

            For n = 1 To 12

                StringBuilder.Append(NextLetterOrNumber)

                ' Hyphens follow the 4th and 8th characters but not the 12th.
                If n Mod 4 = 0 AndAlso n <> 12 Then
                    StringBuilder.Append("-")
                End If

            Next

            PosibleKey = StringBuilder.ToString()
        Loop

        Return PosibleKey
    End Function

End Class
