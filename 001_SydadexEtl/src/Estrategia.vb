''' <summary>
''' Wraps one parsed instruction and exposes its type and a display name. The name is the main
''' identifier's full name, with a "LOGGER " prefix when the instruction is a logger.
''' </summary>
Public Class Estrategia
    ''' <summary>
    ''' Instruccion de tipo create
    ''' </summary>
    Public Property Instruccion As Sql.IInstruccion

    Sub New(i As Sql.IInstruccion)
        Instruccion = i
    End Sub

    Public ReadOnly Property InstructionType As Sql.InstructionType
        Get
            Return Instruccion.Type
        End Get
    End Property

    Public ReadOnly Property Name As String
        Get
            If InstructionType = Sql.InstructionType.Logger Then
                Return "LOGGER " & Instruccion.MainIdentifier.FullName
            Else
                Return Instruccion.MainIdentifier.FullName
            End If
        End Get
    End Property

End Class
