Imports System.Runtime.CompilerServices

Partial Public Module ExtensionesDeType

    ''' <summary>
    ''' True for date and time types (Date, DateTimeOffset, DateOnly), also as Nullable.
    ''' </summary>
    <Extension>
    Public Function IsDateType(tipo As Type) As Boolean
        If tipo Is Nothing Then Return False
        Dim t = If(Nullable.GetUnderlyingType(tipo), tipo)
        Return t Is GetType(Date) OrElse t Is GetType(DateTimeOffset) OrElse t Is GetType(DateOnly)
    End Function

End Module
