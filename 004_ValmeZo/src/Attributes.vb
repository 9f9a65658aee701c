''' <summary>
''' Esta clase indica que la aplicacion soporta traduccion gracias al traductor incorporado con Sydadex 2.0, y Sydadex se auto traducira.
''' </summary>
Public Class UITranslationAvailableAttribute
    Inherits Attribute
End Class

''' <summary>
''' Atributo de numeracion
''' </summary>
Public Class NumerationAttribute
    Inherits Attribute
End Class


''' <summary>
''' Atributo para los objetos que se necesitan inicializar
''' </summary>
Public Class InitializeAttribute
    Inherits Attribute
End Class

''' <summary>
''' Marker without members; only its presence counts. With no AttributeUsage, it can mark any
''' target, once each.
''' </summary>
Public Class SecretAttribute
    Inherits Attribute
End Class
