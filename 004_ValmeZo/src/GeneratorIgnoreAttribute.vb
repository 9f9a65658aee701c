''' <summary>
''' Columnas que se pasan por alto en el generador de formularios de mantenimiento
''' </summary>
Public Class GeneratorIgnoreAttribute
    Inherits Attribute

End Class
