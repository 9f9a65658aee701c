''' <summary>
''' Asocia a una clase EntityConnector con una autorizacion predeterminada 
''' </summary>
Public Class DefaultAuthorizationAttribute
    Inherits Attribute

    ''' <summary>
    ''' No AttributeUsage, so it can mark any target, once each.
    ''' </summary>
    Public Property Mode As AuthorizationMode

    Sub New(mode As AuthorizationMode)
        Me.Mode = mode
    End Sub

End Class
