Imports System.ComponentModel
Imports System.Runtime.CompilerServices
Imports Sydadex.Sql

Partial Public Module ExtensionesDeEnum

#Region "DescriptionAttribute"
    <Extension()> Function DescripcionTraducida(valor As [Enum]) As String
        Return Language.Traducir(valor)
    End Function
#End Region


End Module
