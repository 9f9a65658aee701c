Imports System.Runtime.CompilerServices
Imports Sydadex.Sql

Public Module ExtensionesDeArquitecture

#Region " Enum Platform "
    ''' <summary> Equivale a la cadena de caracteres en la que se indica la propiedad 
    ''' "Platform" en el archvio *.csproj de un proyecto.</summary>
    <Extension()> Public Function Platform(ByVal arch As Architectures) As String
        ' Only AnyCPU takes its text from the description attribute; every other architecture
        ' yields the literal "AnyCPU".
        If arch = Architectures.AnyCPU Then Return arch.DescriptionAttribute Else Return "AnyCPU"
    End Function
#End Region

End Module
