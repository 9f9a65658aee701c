''' <summary>
''' Asocia un tipo a una clase que procesa sus drivers
''' </summary>
Public Class DriveCredentialsAttribute
    Inherits Attribute

    ''' <summary>
    ''' No AttributeUsage, so it can mark any target, once each.
    ''' </summary>
    Public Property Type As Type

    Sub New(t As Type)
        Me.Type = t
    End Sub

End Class
