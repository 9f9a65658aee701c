' Base user control for file panels. It sets a default padding and keeps one cancellation source,
' which each CancelarYNuevoToken call cancels and replaces. It also raises CerrarArchivo, and the
' shared overloads let derived code do both on any given panel.
Imports System.Threading
Imports System.Windows
Imports System.Windows.Controls

Namespace Controls
    Public Class PanelArchivo
        Inherits UserControl

        Public Event CerrarArchivo As EventHandler

        Protected CancelationToken As CancellationTokenSource = New CancellationTokenSource

        ''' <summary>
        ''' Tokens taken before this call stay cancelled; only work that reads the new source
        ''' afterward runs uncancelled.
        ''' </summary>
        Public Overloads Sub CancelarYNuevoToken()
            If Not CancelationToken.IsCancellationRequested Then
                CancelationToken.Cancel()
            End If
            CancelationToken = New CancellationTokenSource
        End Sub

        Public Sub New()
            Padding = New Thickness(60, 20, 60, 20)
        End Sub

        Protected Overloads Shared Function CancelarYNuevoToken(panel As PanelArchivo) As CancellationToken
            panel.CancelarYNuevoToken()
            Return panel.CancelationToken.Token
        End Function

        Protected Overloads Shared Sub RaiseCerrarArchivo(panel As PanelArchivo)
            panel.RaiseCerrarArchivo()
        End Sub

        Protected Overloads Sub RaiseCerrarArchivo()
            RaiseEvent CerrarArchivo(Me, EventArgs.Empty)
        End Sub
    End Class
End Namespace
