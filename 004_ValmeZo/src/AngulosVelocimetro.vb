' Holds a start and end angle in degrees as two integer properties, with five shared presets
' spanning 90, 90, 180, 270 and 300 degrees.
Option Explicit On
Option Strict On

Imports Sydadex.Sql

<SDL("ANGULO")>
Public Class AngulosVelocimetro

    Public Shared ReadOnly AngulosCuartoIzquierda As New AngulosVelocimetro(180, 270)
    Public Shared ReadOnly AngulosCuartoDerecha As New AngulosVelocimetro(270, 360)
    Public Shared ReadOnly AngulosSemicircular As New AngulosVelocimetro(180, 360)
    Public Shared ReadOnly AngulosCoche As New AngulosVelocimetro(135, 405)
    ''' <summary>
    ''' This is the only preset that starts below zero: it runs from -240 to 60.
    ''' </summary>
    Public Shared ReadOnly AngulosCircular As New AngulosVelocimetro(-240, 60)

    Public Sub New()

    End Sub

    Public Sub New(ini As Integer, fin As Integer)
        AnguloInicio = ini
        AnguloFin = fin
    End Sub
    Public Property AnguloInicio As Integer
    Public Property AnguloFin As Integer

End Class
