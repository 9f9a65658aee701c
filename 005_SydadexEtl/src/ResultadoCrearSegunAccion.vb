Imports ValmeZo

''' <summary>
''' Resultado de crear un IDataModel con el método AddNew
''' </summary>
Public Class ResultadoCrearSegunAccion

    ''' <summary>
    ''' The default is CreateNewAsFile = False.
    ''' </summary>
    Public Sub New()
        MyClass.New(CreateAsFile:=False)
    End Sub

    Public Sub New(ByVal createAsFile As Boolean)
        Me.CreateNewAsFile = createAsFile
    End Sub

    ''' <summary>
    ''' Set only by the constructor.
    ''' </summary>
    Public ReadOnly Property CreateNewAsFile As Boolean

    Public Property DataModel As IDataModel

    Public Property Result As ExecutionResult

End Class
