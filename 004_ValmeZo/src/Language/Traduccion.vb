Namespace Language
    ''' <summary>
    ''' Texts of the program in the user's language.
    ''' </summary>
    Public Module Traduccion

        ''' <summary>
        ''' The literal named after the member (in the culture of Literals), or its description when
        ''' Literals has none.
        ''' </summary>
        Public Function Traducir(valor As [Enum]) As String
            If valor Is Nothing Then Return Nothing
            Return If(Literals.ResourceManager.GetString(valor.ToString(), Literals.Culture), valor.DescriptionAttribute)
        End Function

    End Module
End Namespace
