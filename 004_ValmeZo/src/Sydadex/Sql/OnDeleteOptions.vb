Namespace Global.Sydadex.Sql
    ''' <summary>
    ''' ON DELETE rule of a foreign key. Sin_Accion means "not written"; SinAccion is NO ACTION.
    ''' </summary>
    Public Enum OnDeleteOptions
        Sin_Accion = 0
        SinAccion = 1
        Cascada = 2
        EstablecerNull = 3
        EstablecerDefault = 4
    End Enum
End Namespace
