Imports ValmeZo

Namespace Controls
Public Class CampoCatalog : Inherits TextBoxConBoton

#Region "constructores"

    Public Sub New()
        ButtonCommand = ChangeCatalogCommand
    End Sub

#End Region

    Private Sub ChangeCatalog()
        ' The panel receives the current value, and whatever it returns replaces that value.
        Value = Reports.PanelSeleccionCatalogo.Show(Value)

        OnValueChanged(Nothing)
    End Sub
    Private ReadOnly ChangeCatalogCommand As New Comando(AddressOf ChangeCatalog)

    ''' <summary>
    ''' Devuelve el texto a aplicar al TextBox en función del valor recibido
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Protected Overrides Function TextoDelValue() As String
        ' Catalog locations are shown by their Localizator. Any other value falls back to the base
        ' text.
        If TypeOf Value Is IReadableFileLocation Then
            Return CType(Value, IReadableFileLocation).Localizator
        Else
            Return MyBase.TextoDelValue()
        End If
    End Function

End Class
End Namespace
