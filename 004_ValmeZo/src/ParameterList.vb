Imports Sydadex.Sql

''' <summary>
''' List of parameters as written in SDL (PARAMETER_LIST ...).
''' </summary>
<SDL("PARAMETER_LIST")>
Public Class ParameterList

    Public Sub New()
    End Sub

    Public Property Items As List(Of Parameter) = New List(Of Parameter)
End Class
