Public Class JoinModel
    Implements IJoinModel

    ''' <summary>
    ''' Full name of the referenced table.
    ''' </summary>
    Public Property ParentName As String Implements IJoinModel.ParentName

    Public Property UsingColumnsTable As IEnumerable(Of String) Implements IJoinModel.UsingColumnsTable

End Class
