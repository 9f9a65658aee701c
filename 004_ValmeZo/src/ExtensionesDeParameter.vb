' Helpers for SQL variables and parameter lists. Variables are looked up by key, with or without a
' leading @. Parameter lists can be cloned, refreshed from another list, merged by adding only new
' keys, and written as a "WITH (...)" header placed before a query text.
Imports System.Runtime.CompilerServices
Imports System.Text
Imports Sydadex.Sql

Public Module ExtensionesDeParameter

#Region "Varaibles"
    <Extension>
    Public Function GetVariable(vars As IEnumerable(Of ISqlVariable), name As String) As ISqlVariable
        If vars Is Nothing Or name Is Nothing Then Return Nothing
        ' TrimStart removes every leading @, so "@Year" and "Year" find the same variable; the
        ' first match wins.
        Return vars.Where(Function(p) p.ParamKey.EsIgualA(name.TrimStart("@"c))).FirstOrDefault
    End Function
    <Extension>
    Public Function IsArray(vars As IEnumerable(Of ISqlVariable), name As String) As Boolean
        Dim var = vars.GetVariable(name)
        If var Is Nothing Then Return False
        Return var.IsArray
    End Function
    <Extension>
    Public Function GetValue(vars As IEnumerable(Of ISqlVariable), name As String) As IExpression
        Dim var = vars.GetVariable(name)
        ' Gives Nothing both for a missing variable and for one with no Expression.
        If var?.Expression Is Nothing Then Return Nothing
        Return var.Expression
    End Function

#End Region 'Varaibles
#Region "IEnumerable(Of Parameter)"
    <Extension>
    Public Function Clone(source As IEnumerable(Of Parameter)) As IEnumerable(Of Parameter)
        Return source.Select(Function(param) param.Clone()).ToList
    End Function
    <Extension>
    Public Sub CopyValuesFrom(target As IEnumerable(Of Parameter), source As IEnumerable(Of Parameter))

        For Each param In target
            ' The target's own Parameter objects are changed in place. Each one takes the value of
            ' the first source parameter with an equivalent key.
            param.CopyValue(source.FirstOrDefault(Function(p) param.Key.EsEquivalente(p.Key)))
        Next
    End Sub
    <Extension>
    Public Function ConcatOnlyNews(target As IEnumerable(Of Parameter), source As IEnumerable(Of Parameter)) As IEnumerable(Of Parameter)

        ' An empty target gives clones of the source. An empty source returns the target itself,
        ' not a copy.
        If target.IsNullOrEmpty Then
            Return source.Select(Function(param) param.Clone()).ToList
        End If

        If source.IsNullOrEmpty Then Return target

        For Each param In source
            ' target is reassigned inside the loop, so a key repeated in source is added only
            ' once; appended entries are clones, and the target's originals stay in front.
            If target.FirstOrDefault(Function(p) p.Key.EsEquivalente(param.Key)) Is Nothing Then
                target = target.Concat({param.Clone()})
            End If
        Next
        Return target.ToList
    End Function

#End Region
    <Extension>
    Public Function SydadexSql(param As Parameter) As String
        ' Example: key Year or @Year with no value gives "@Year = NULL".
        Return $"@{param.ParamKey} = {If(param.Value Is Nothing, "NULL", param.Value.SydadexSql)}"
    End Function

    <Extension>
    Public Function ToQueryHeader(paramList As IEnumerable(Of Parameter)) As String
        If Not paramList.IsNullOrEmpty Then
            ' Each parameter renders as "@Key = value", or NULL when there is no value; they are
            ' joined with ", " after "WITH " and wrapped by Entreparentesis.
            Return "WITH " & String.Join(", ", paramList.Select(Function(param) param.SydadexSql)).Entreparentesis
        End If
        Return String.Empty
    End Function

    <Extension>
    Public Function AttachHeaderTo(paramList As IEnumerable(Of Parameter), sydadexSql As String) As String
        ' A Nothing query or an empty list returns the query unchanged; otherwise the header takes
        ' its own line above the query.
        If sydadexSql Is Nothing Or paramList.IsNullOrEmpty Then Return sydadexSql

        Dim str As New StringBuilder
        str.AppendLine(paramList.ToQueryHeader)
        str.Append(sydadexSql)

        Return str.ToString
    End Function
End Module
