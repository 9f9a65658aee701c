''' <summary>
''' Outcome of a join check: message, result type, date and a nullable Duration.
''' </summary>
<Sql.SDL("JOIN VERIFICATION", Sql.SerializationModes.Economy)>
Public Interface IJoinVerification
    Property Message As String
    Property ResultType As ExecutionResultType
    Property [Date] As Date
    Property Duration As Double?
End Interface
