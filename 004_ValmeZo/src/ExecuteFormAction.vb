''' <summary>
''' Esta acción guarda una colección de sentencias que se ejecutarán solo al hacer clic en un botón de un formulario de Sydadex.
''' </summary>
<Sql.SDL("FORM ACTION")>
<Sql.Category("Obsoleto")>
Public Class ExecuteFormAction : Inherits EngineAction

    Public Property Action As IEnumerable(Of Sql.IStatement)
    Public Property Target As String

    Public Sub New()

    End Sub

    Public Overrides Sub Invoke(engine As EngineContext)
        ' Every statement runs as a non-query, one at a time, so nothing here keeps a result
        ' table.
        For Each stm In Action
            Call New ExecuteNonQueryAction(stm).Execute(engine)
        Next
    End Sub

End Class
