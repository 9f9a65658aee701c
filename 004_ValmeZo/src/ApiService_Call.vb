' Reads and writes resources by path for an optional user. Reads go through ApiContext, and typed
' reads round-trip the result through JSON into the requested type. Writes call EvaluateSql, which
' resolves the resource, binding its route variables and checking access, and asks the matched
' table for a delete, update or insert statement. ExecuteVerb then runs that statement on the
' catalog's data source. Each statement that runs, and each select, is appended to
' ExecutedQueries.
Imports System.Net.Http
Imports Sydadex.Sql

Partial Public Class ApiService
    Public Function Exists(path As String, Optional user As AuthenticatedUser = Nothing) As Boolean
        ' A path counts as existing only when the read yields a non-Nothing result.
        Return [Get](path, user) IsNot Nothing
    End Function
    Public Function GetDictionary(path As String, user As AuthenticatedUser) As ObjectDictionary
        ' The Object result must convert to ObjectDictionary. Any other type fails at run time.
        Return [Get](path, user)
    End Function
    Public Function GetObjectArray(Of T)(path As String, user As AuthenticatedUser, Optional filter As Object = Nothing) As IEnumerable(Of T)
        Dim Result As IEnumerable(Of ObjectDictionary) = [Get](path, user, filter)
        ' The JSON round trip maps each dictionary's keys onto the members of T.
        Dim Json = Result.JsonSerialize
        Return Json.JsonDeserialize(Of IEnumerable(Of T))
    End Function
    Public Function GetObject(Of T)(path As String, user As AuthenticatedUser, Optional filter As Object = Nothing) As T
        ' Whatever the resource gives (an object, a scalar, a dictionary) is converted through JSON into T.
        Dim Json = ExtensionesDeObject_Common.JsonSerialize([Get](path, user, filter))
        Return Json.JsonDeserialize(Of T)
    End Function
    Public Function GetJson(req As ApiRequest) As String
        Return ExtensionesDeObject_Common.JsonSerialize([Get](req))
    End Function
    Public Function GetJson(path As String, Optional user As AuthenticatedUser = Nothing) As String
        Return GetJson(New ApiRequest(path, user))
    End Function
    Public Function [Get](path As String, Optional user As AuthenticatedUser = Nothing, Optional filter As Object = Nothing) As Object
        ' On the right-hand side, User and Filter are the parameters, because VB names ignore
        ' case.
        Return [Get](New ApiRequest(path) With {.User = User, .Filter = Filter})
    End Function
    Public Sub DeleteIfExists(path As String, Optional user As AuthenticatedUser = Nothing)
        If Not Exists(path, user) Then Return
        ' A Delete result returned here is discarded.
        Delete(path, user)
    End Sub
    Public Function Delete(path As String, user As AuthenticatedUser) As String
        Return ExecuteVerb(New ApiRequest(path) With {.Method = HttpMethod.Delete, .User = user})
    End Function
    Public Function Post(Of T)(path As String, obj As T, user As AuthenticatedUser) As String
        Return ExecuteVerb(New ApiRequest(path) With {.Method = HttpMethod.Post, .Body = obj.JsonSerialize, .User = user})
    End Function
    Public Function Put(Of T)(path As String, obj As T, user As AuthenticatedUser) As String
        Return ExecuteVerb(New ApiRequest(path) With {.Method = HttpMethod.Put, .Body = obj.JsonSerialize, .User = user})
    End Function
    Public Function ExecuteVerb(req As ApiRequest) As String
        Dim Path = req.Path
        Dim Verb = req.Method
        Dim Query = EvaluateSql(req)
        ' An empty statement, from a PUT with nothing to set, reports success without touching the
        ' data source or ExecutedQueries.
        If Query = "" Then Return $"{Verb.ToString.ToUpper} executed."
        ExecutedQueries.Add(Query)
        Try
            Catalog.DataSource.ExecuteNonQuery(Query, Nothing)
        Catch ex As Exception
            ' The error is wrapped with the method and path, and the original exception is kept as
            ' the inner one.
            Throw New ExecutingVerbException(req.MethodAndPath, ex)
        End Try
        Return $"{Verb.ToString.ToUpper} executed."
    End Function
    Public Function ExecuteSelect(sydadexSql As String, req As ApiRequest) As DataTable
        Executedqueries.Add(sydadexSql)
        Dim Context = Catalog.EngineContext
        ' Variables set here replace whatever the context held. A Nothing list becomes empty, and
        ' Nothing entries are dropped.
        Context.ParseOptions.Variables = req.Variables.EmptyIfNull.SkipNulls.ToList
        Dim ExecutionRequest = New SydadexSqlExecutionRequest(sydadexSql, Context)
        ' The select is recorded on the request as well as on the service.
        req.ExecutedQueries.Add(ExecutionRequest)
        Return Catalog.DataSourceEfectivo.ExecuteQuery(ExecutionRequest)
    End Function
    Public Function [Get](req As ApiRequest) As Object
        Return ApiContext.Get(Me, req)
    End Function
    Public Function EvaluateSql(path As String, method As HttpMethod, body As String) As String
        Return EvaluateSql(New ApiRequest(path) With {.Method = method, .Body = Body})
    End Function
    Public Function EvaluateSql(req As ApiRequest) As String
        Dim Method = req.Method
        Dim Entity = GetResource(req)
        Dim Data As ApiData = Entity.Data
        Dim Table = Catalog.FindTableByAlias(Entity.Table)
        ' This uses variables that GetResource just added to the request, so the order matters. A
        ' resource with no Data gives a Nothing predicate.
        Dim Predicate = Data?.PredicateSql(req.Variables)
        ' An alias that matches no catalog table ends the request here.
        If Table Is Nothing Then Throw New NotImplementedException
        If Method = HttpMethod.Delete Then
            Return Table.DeleteRowByItsPrimaryKeySentence(Predicate)
        ElseIf Method = HttpMethod.Put Then
            Dim Values = req.BodyDictionary
            Dim Dic = Data.DecodeDictionary(Values, Table, True)
            ' With no column left to set (a body of only the identity) its row is still looked up, and nothing is sent.
            If Dic.Count = 0 Then
                Table.GetPrimaryKeyRow(Predicate)
                Return ""
            End If
            Return Table.UpdateRowByItsPrimaryKeySentence(Dic, Predicate)
        ElseIf Method = HttpMethod.Post Then
            Dim Values = req.BodyDictionary
            Dim Dic = Data.DecodeDictionary(Values, Table)
            Return Table.InsertSentence(Dic)
        End If
        ' Only DELETE, PUT and POST produce a statement; GET and every other method reach this
        ' throw.
        Throw New NotImplementedException
    End Function


End Class
