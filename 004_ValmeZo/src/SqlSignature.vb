Imports System.IO
Imports System.Runtime.CompilerServices
Imports System.Security.Cryptography

''' <summary>
''' Signs the texts the product writes for itself (device, licence and update files) so that a
''' change made by hand is noticed. The signature goes on a last line written as a SQL comment,
''' which the SDL reader skips. The key is made at random the first time, per user, and kept in
''' the user's data directory: a file signed on another machine does not count as signed here.
''' </summary>
Public Module SqlSignature

    Private Const SignaturePrefix As String = "-- SIGNATURE "

    Private ReadOnly Property Key As Byte()
        Get
            Dim keyFile = New FileInfo(Path.Combine(SydadexDirectories.LocalDataDirectory.FullName, "signature.key"))
            If Not keyFile.Exists Then File.WriteAllBytes(keyFile.FullName, RandomNumberGenerator.GetBytes(32))
            Return File.ReadAllBytes(keyFile.FullName)
        End Get
    End Property

    Private Function Signature(text As String) As String
        Return Convert.ToBase64String(HMACSHA256.HashData(Key, System.Text.Encoding.UTF8.GetBytes(text)))
    End Function

    ''' <summary>
    ''' The text with its signature line added.
    ''' </summary>
    <Extension>
    Public Function SqlSigned(text As String) As String
        Return text & vbCrLf & SignaturePrefix & Signature(text)
    End Function

    ''' <summary>
    ''' True when the file ends in the signature of the rest of its text.
    ''' </summary>
    <Extension>
    Public Function IsSqlSigned(file As FileInfo) As Boolean
        file.Refresh()
        If Not file.Exists Then Return False
        Dim text = IO.File.ReadAllText(file.FullName)
        Dim position = text.LastIndexOf(vbCrLf & SignaturePrefix, StringComparison.Ordinal)
        If position < 0 Then Return False
        Dim expected = System.Text.Encoding.ASCII.GetBytes(Signature(text.Substring(0, position)))
        Dim found = System.Text.Encoding.ASCII.GetBytes(text.Substring(position + 2 + SignaturePrefix.Length).Trim())
        Return CryptographicOperations.FixedTimeEquals(expected, found)
    End Function

    ''' <summary>
    ''' Adds the signature line to the file's current text.
    ''' </summary>
    <Extension>
    Public Sub Sign(file As FileInfo)
        IO.File.WriteAllText(file.FullName, IO.File.ReadAllText(file.FullName).SqlSigned)
    End Sub

End Module
