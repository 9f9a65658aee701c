Namespace Global.Crono.Sql

    ''' <summary>
    ''' The old module name of the Sydadex.Sql type helpers, for callers that name it.
    ''' </summary>
    Public Module ExtensionesDeType

        Public Function CreateFrom(t As Type, value As Object, Optional baseDirectory As Sydadex.Sql.GenericPathString = Nothing) As Object
            Return Sydadex.Sql.ExtensionesDeType.CreateFrom(t, value, baseDirectory)
        End Function

        Public Function FindConstruction(t As Type, genericDefinition As Type) As Type
            Return Sydadex.Sql.ExtensionesDeType.FindConstruction(t, genericDefinition)
        End Function

    End Module

End Namespace
