' Maps true and false to two different emoji, each built from a hex string.
Imports System.Runtime.CompilerServices

Public Module ExtensionesDeBoolean


#Region " Texto "

    <Extension> Public Function ToEmoji(value As Boolean) As String
        Return If(value, ExtensionesDeString.ToEmoji("E29C85"), ExtensionesDeString.ToEmoji("E29D8C"))
    End Function
#End Region


End Module
