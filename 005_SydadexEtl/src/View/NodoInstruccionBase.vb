' Base tree node for an instruction. The constructor copies the instruction's icon and name onto
' the node and wires one modify command to both double-click and the command list. Warnings are
' read through a delegate that calls Avisos, which yields a repeated-instruction warning.
Imports ValmeZo
Imports ValmeZo.Language
Imports DorsaVel

Namespace View
    ''' <summary>
    ''' Clase base para un nodo que representa una Instrucción.
    ''' </summary>
    Public Class NodoInstruccionBase
        Inherits Nodo


        Private _Instruccion As InstruccionBase
        ''' <summary>
        ''' Instrucción representada con este nodo.
        ''' </summary>
        Public ReadOnly Property Instruccion As InstruccionBase
            Get
                Return _Instruccion
            End Get
        End Property

        ''' <summary>
        ''' Comando para iniciar la modificación de la instrucción.
        ''' </summary>
        Protected ReadOnly ComandoModificar As New Comando(Literals.Modify, AddressOf Modificar, Nothing)


        Public Sub New(i As InstruccionBase)
            _Instruccion = i
            ObtenedorAvisos = Function() Avisos()
            ' With a null instruction the node gets no icon, text or commands, and Modificar does
            ' nothing.
            If Instruccion IsNot Nothing Then
                Icono = i.Icon.ToImageSource
                Texto = Instruccion.Name
                ComandoDobleClick = ComandoModificar
                Comandos = {ComandoModificar}
            End If
        End Sub

        Public Sub Modificar()
            If Instruccion IsNot Nothing Then
                Me.AbrirEnEditor(Instruccion)
            End If
        End Sub

        Public Overridable Iterator Function Avisos() As IEnumerable(Of Aviso)
            ' The null-conditional gives Nothing for a null instruction, which the If treats as
            ' False, so no warning is yielded.
            If Instruccion?.EstaRepetido Then
                Yield New Aviso(Literals.RepeatedInstruction)
            End If
        End Function

    End Class
End Namespace
