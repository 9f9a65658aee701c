Imports System.Runtime.CompilerServices

Public Module ExtensionesDeFormat
    <Extension>
    Public Function IsNullOrEmpty(format As IFormat) As Boolean
        ' Also true when format itself is Nothing.
        Return String.IsNullOrEmpty(format?.DisplayFormat)
    End Function

    ''' <summary>
    ''' Determina si el texto debe tratarse de un hipervinculo
    ''' </summary>
    <Extension>
    Public Function IsHyperlink(format As IFormat) As Boolean
        ' Only a BasicFormat of type Hyperlink counts; other IFormat implementations return False.
        Return TypeOf format Is BasicFormat AndAlso CType(format, BasicFormat).FormatType = BasicFormatTypes.Hyperlink
    End Function

    ''' <summary>
    ''' Determina si el texto debe tratarse como una img
    ''' </summary>
    <Extension>
    Public Function IsImage(format As IFormat) As Boolean
        Return TypeOf format Is ImageFormat
    End Function

    <Extension>
    Public Function ApplyFormatTo(format As IFormat, obj As Object) As String
        ' Returns Nothing when format or its DisplayFormat is Nothing, otherwise the string
        ' overload does the formatting.
        If format Is Nothing Then Return Nothing
        Dim strFormat = format.DisplayFormat
        If strFormat Is Nothing Then Return Nothing
        Return strFormat.ApplyFormatTo(obj)
    End Function
End Module
