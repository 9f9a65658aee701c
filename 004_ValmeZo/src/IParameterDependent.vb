''' <summary>
''' Holds a set of Parameter values and receives a callback when they are updated.
''' </summary>
Public Interface IParameterDependent
    Property Parameters As IEnumerable(Of Parameter)
    Sub OnParametersUpdated(updatedParameters As IEnumerable(Of Parameter))
End Interface
