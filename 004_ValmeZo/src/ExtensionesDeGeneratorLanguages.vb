''' <summary>
''' Chooses the file extension for generated code: TypeScript gives ts, and every other language
''' gives vb.
''' </summary>
Public Module ExtensionesDeGeneratorLanguages
    Public Function ToFileExtension(lang As GeneratorLanguages) As FileExtensions
        If lang = GeneratorLanguages.TypeScript Then
            Return FileExtensions.ts
        Else
            Return FileExtensions.vb
        End If
    End Function
End Module
