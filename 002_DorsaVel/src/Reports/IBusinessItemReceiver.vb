' Contract for an object that accepts a common business item through RecibirObjeto.
Imports ValmeZo

Namespace Reports
    Public Interface IBusinessItemReceiver
        Sub RecibirObjeto(o As ICommonBusinessItem)
    End Interface
End Namespace
