''' <summary>
''' An extra button of a DorsaVelMessajeBox: the command it runs and whether the box closes after
''' running it.
''' </summary>
Public Class DorsaVelMessageBoxComandInfo

    Public ReadOnly Property Command As Comando

    Public Property CloseMessageBoxOnExecute As Boolean

    Public Sub New(command As Comando)
        Me.Command = command
    End Sub

End Class
