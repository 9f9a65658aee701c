''' <summary>
''' Lazily turns a sequence of enum items into their values, skipping items that are Nothing.
''' </summary>
Public Module ExtensionesDeEnumItem


    <System.Runtime.CompilerServices.Extension()>
    Public Iterator Function Values(Of T)(ByVal items As IEnumerable(Of EnumItem(Of T))) As IEnumerable(Of T)
        For Each item In Sydadex.Sql.ExtensionesDeEnumerable.EmptyIfNull(items)
            ' Because Nothing entries are dropped, the result can be shorter than the input.
            If Not item Is Nothing Then
                Yield item.Value
            End If
        Next
    End Function

End Module
