Imports DorsaVel.Controls

Namespace Reports
''' <summary>
''' Clase base para controles que reciben una lista de valores, para modificar criterios del filtro
''' </summary>
Public Class ControlModificarExpresionesConListaValores
    Inherits ControlModificarExpresionesBase

    ''' <summary>
    ''' Empty defaults: a subclass that does not override these ignores add and remove requests.
    ''' </summary>
    Friend Overridable Overloads Sub QuitarValores()

    End Sub

    Friend Overridable Overloads Sub AnadirValores(valores As IEnumerable)

    End Sub
End Class
End Namespace
