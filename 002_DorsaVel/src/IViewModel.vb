''' <summary>
''' View model contract with one method to load its model and one to save it.
''' </summary>
Public Interface IViewModel

    Sub LoadModel()

    Sub SaveModel()

End Interface
