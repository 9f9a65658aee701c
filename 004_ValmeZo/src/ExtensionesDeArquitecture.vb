Imports System.Runtime.CompilerServices
Imports Sydadex.Sql

Public Module ExtensionesDeArquitecture

#Region " Enum Platform "
    ''' <summary> Equivale a la cadena de caracteres en la que se indica la propiedad 
    ''' "Platform" en el archvio *.csproj de un proyecto.</summary>
    <Extension()> Public Function Platform(ByVal arch As Architectures) As String
        ' AnyCPU yields the literal "AnyCPU"; every other architecture takes its text from
        ' the description attribute.
        If arch = Architectures.AnyCPU Then Return "AnyCPU" Else Return arch.DescriptionAttribute
    End Function
#End Region

End Module
