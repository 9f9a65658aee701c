''' <summary>
''' A request result made of a message plus data of any type.
''' </summary>
<Sql.SDL("RequestResult")>
Public Interface IRequestResult
    Property Message As String
    Property Data As Object
End Interface
