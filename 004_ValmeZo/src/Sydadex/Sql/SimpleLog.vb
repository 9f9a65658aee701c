Namespace Global.Sydadex.Sql

    ''' <summary>
    ''' Registro mínimo de líneas de texto, por ejemplo la salida de un proceso o de una descarga.
    ''' </summary>
    Public Class SimpleLog

        Private ReadOnly _Lines As New List(Of String)

        Public Event LineWritten(text As String)

        ''' <summary>
        ''' Copia de las líneas escritas hasta ahora.
        ''' </summary>
        Public ReadOnly Property Lines As List(Of String)
            Get
                SyncLock _Lines
                    Return _Lines.ToList()
                End SyncLock
            End Get
        End Property

        Public Overridable Sub WriteLog(text As String)
            SyncLock _Lines
                _Lines.Add(text)
            End SyncLock
            RaiseEvent LineWritten(text)
        End Sub

        Public Overrides Function ToString() As String
            Return String.Join(Environment.NewLine, Me.Lines)
        End Function

    End Class

End Namespace
