Imports System.Data.Common
Imports System.Runtime.CompilerServices
Imports Sydadex.Sql

Public Module ExtensionesDeActionResult


    ''' <summary>
    ''' Devuelve el Data de 'r' si es de tipo T, o nulo en caso contrario.
    ''' </summary>
    <Extension> Public Function Data(Of T)(r As ActionResult) As T
        ' TypeOf fails on Nothing, so a null Data also yields Nothing, or the default for value
        ' types.
        If TypeOf r.Data Is T Then Return CType(r.Data, T)
        Return Nothing
    End Function

    <Extension> Public Function DataTable(r As ActionResult) As DataTable
        Return r.Data(Of DataTable)
    End Function

#Region " XDocument "

    ''' <summary>
    ''' Devuelve el Data de 'r' si es de tipo XDocument, o nulo en caso contrario.
    ''' </summary>
    <Extension> Private Function XDocument(r As ActionResult) As XDocument
        Return r.Data(Of XDocument)
    End Function

    ''' <summary>
    ''' Devuelve el último resultado de tipo XDocument de 'results'.
    ''' </summary>
    <Extension> Public Function LastXDocument(results As IEnumerable(Of ActionResult)) As XDocument
        ' Results whose Data is not an XDocument are skipped. Returns Nothing when none remain.
        Return results.Select(Function(r) (r, r.XDocument)).
            Where(Function(a) a.XDocument IsNot Nothing).
            Select(Function(a) a.XDocument).
            LastOrDefault
    End Function
#End Region

    ''' <summary>
    ''' Devuelve los valores de 'results' en un DataSet.
    ''' </summary>
    <Extension> Public Function ToDataSet(results As IEnumerable(Of ActionResult)) As DataSet
        ' The tables are collected before the loop because each one is then changed and moved into
        ' the new DataSet.
        Dim dtbs = results.Select(Function(r) (r, r.DataTable)).
           Where(Function(a) a.DataTable IsNot Nothing).
           Select(Function(a) a.DataTable).
           ToList
        Dim result As New DataSet("Root")
        For Each dtb In dtbs
            ' Tables.Add rejects a table that already belongs to another DataSet, so this call
            ' must stay before it.
            dtb.RemoveDataSet()
            result.Tables.Add(dtb)
            dtb.RemoveDateTimeOffset()
            dtb.MakeSerializable()
        Next
        Return result
    End Function

    <Extension> Public Function ToHtml(results As IEnumerable(Of ActionResult)) As XDocument
        ' An empty sequence or a null last element gives Nothing.
        Dim lastResult = results.LastOrDefault
        If lastResult Is Nothing Then Return Nothing
        ' Only the last result counts; an earlier HTML result followed by a non-HTML one gives
        ' Nothing.
        If lastResult.ResultDataType = ActionResultDataType.HTML AndAlso TypeOf lastResult.Data Is XDocument Then
            Return DirectCast(lastResult.Data, XDocument)
        End If
        Return Nothing
    End Function

    <Extension> Private Function Tables(results As IEnumerable(Of ActionResult)) As IEnumerable(Of DataTable)

        Return (results.Select(Function(r) (r, r.DataTable)).
                                Where(Function(a) a.DataTable IsNot Nothing).
                                Select(Function(a) a.DataTable)).ToList

    End Function

End Module
