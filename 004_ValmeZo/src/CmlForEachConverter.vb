Imports Crono.Sql

''' <summary>
''' Implementa el método Evaluate para el Elemento CmlForEach.
''' Recorre el origen de datos, por cada DataRow deja una marca en la pila para que la Propiedad Valor de los Views correspondientes se pueda expandir.
''' </summary>
<NonTranslatableDescription("FOR EACH")>
Public Class CmlForEachConverter
    Inherits CmlConverter

    Public Property Data As IExpression(Of DataTable)

    Public Sub New(element As ICmlElement)
        MyBase.New(element)
        Me.Data = CType(GetType(IExpression(Of DataTable)).CreateFrom(Me.Element.Attributes("Data"), Nothing), IExpression(Of DataTable))
    End Sub

    ''' <summary>
    ''' Children are evaluated once per row, with that row stacked, and their output is joined
    ''' in row order. An empty table yields an empty list.
    ''' </summary>
    Public Overrides Function Evaluate(engine As EngineContext) As IEnumerable(Of XNode)
        Dim dt = Me.Data.Evaluate(engine)
        Dim result As New List(Of XNode)
        For Each row As DataRow In dt.Rows
            engine.StackRowAndExecute(row, Sub() result.AddRange(Evaluate(Me.Element.Items, engine)))
        Next
        Return result
    End Function
End Class
