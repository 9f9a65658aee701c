''' <summary>
''' A folder of an export job's tree.
''' </summary>
<Sql.SDL("EXPORT GROUP")>
Public Class ExportQueryGroup
    Implements IExportQueryBase

    Public Property Name As String Implements IExportQueryBase.Name

    <Content>
    Public Property Items As List(Of IExportQueryBase) = New List(Of IExportQueryBase)

    ''' <summary>
    ''' Every query of the group and of its subgroups, in tree order.
    ''' </summary>
    Public Iterator Function AllQueries() As IEnumerable(Of ExportQuery)
        For Each item In Items.EmptyIfNull
            If TypeOf item Is ExportQuery Then
                Yield DirectCast(item, ExportQuery)
            ElseIf TypeOf item Is ExportQueryGroup Then
                For Each q In DirectCast(item, ExportQueryGroup).AllQueries
                    Yield q
                Next
            End If
        Next
    End Function

    Public Overrides Function ToString() As String
        Return Name
    End Function

End Class
