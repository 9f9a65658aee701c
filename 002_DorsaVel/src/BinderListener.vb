Imports System.Text

''' <summary>
''' Un <see cref="System.Diagnostics.TraceListener"/> para errores del <see cref="System.Windows.Data.Binding"/>
''' </summary>
Friend Class BinderListener
    Inherits System.Diagnostics.TraceListener

    ''' <summary>
    ''' Messages build up for the life of the listener; nothing here ever clears them.
    ''' </summary>
    Private sb As New StringBuilder

    ''' <summary>
    ''' Graba un mensaje
    ''' </summary>
    ''' <param name="message">Mensaje</param>
    Public Overrides Sub Write(message As String)
        ' Write adds no line break; only WriteLine ends a line.
        sb.Append(message)
    End Sub

    ''' <summary>
    ''' Graba una línea
    ''' </summary>
    ''' <param name="message">Mensaje</param>
    Public Overrides Sub WriteLine(message As String)
        sb.AppendLine(message)
    End Sub

    ''' <summary>
    ''' Retorna los mensajes acumulados
    ''' </summary>
    Public Overrides Function ToString() As String
        Return sb.ToString
    End Function

End Class
