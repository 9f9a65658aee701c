' Contract for controls that fill a DataObject themselves for the requested CopyTypes value.
Imports System.Windows

Namespace Reports

    Public Interface ICustomCopy

        Sub Copiar(obj As DataObject, copyType As CopyTypes)

    End Interface

End Namespace
