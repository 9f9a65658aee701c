' Declares an assembly-internal exception record with an id, a date, a message and a full message.
Imports System.Data.Common

<Sql.SDL("EXCEPTION")>
Friend Interface IException
    Property ExceptionId As Integer
    Property [Date] As Date
    Property Message As String
    Property FullMessage As String
End Interface
