' Marks an existing command as the execute command by setting Application.ExecuteCommandId and a
' play icon, and returns the same instance.
Imports System.Runtime.CompilerServices
Imports DorsaVel

Public Module ExtensionesDeComando
    ''' <summary>
    ''' Ejecutar
    ''' </summary>
    <Extension>
    Public Function SetAsExecuteCommand(c As Wpf.Comando) As Comando
        c.Id = Application.ExecuteCommandId
        c.Icono = Recursos.BitmapImage("/Resources/img/16x16/media_play.png")
        Return c
    End Function

End Module
