Public Interface IParameterDependent
    Sub OnParametersUpdated(updatedParameters As IEnumerable(Of Parameter))
End Interface
