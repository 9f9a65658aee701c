' Tracks one submitted CronoSql text from creation through translation and execution. The
' constructors register each request in a shared bag that AllRequests reads in creation order,
' until Archive removes it. Reading Items translates the statements once into SqlExecutionRequest
' items, and SQL, SqlInfo and Cancel work over those items. ExecuteQuery and ExecuteNonQuery run a
' caller-supplied delegate through Execute, which stamps start and end times, records any
' exception and keeps the shared executing set in step with the IsBusyChanged event. Status and
' CommentInfo are derived from those timestamps and the exception.
Imports System.Text
Imports System.Runtime.CompilerServices
Imports Crono.Sql

Public Class CronoSqlExecutionRequest

    ''' <summary>
    ''' Bolsa de instrucciones
    ''' </summary>
    Shared ReadOnly Bag As New ConcurrentHashSet(Of CronoSqlExecutionRequest)
    ''' <summary>
    ''' Holds only requests whose Execute is running, so overlapping executions keep IsBusy true
    ''' until the last one finishes.
    ''' </summary>
    Shared ReadOnly BagExecuting As New ConcurrentHashSet(Of CronoSqlExecutionRequest)
    ''' <summary>
    ''' Raised on entering and on leaving each Execute, carrying IsBusy as it stands after the set
    ''' was updated.
    ''' </summary>
    Public Shared Event IsBusyChanged(isBusy As Boolean)
    ''' <summary>
    ''' A sorted snapshot copy; archived requests are absent because Archive removes them from Bag.
    ''' </summary>
    Shared ReadOnly Property AllRequests As List(Of CronoSqlExecutionRequest)
        Get
            Return (From r In Bag.Keys
                   Order By r.CreationDate).ToList
        End Get
    End Property

    Shared ReadOnly Property IsBusy As Boolean
        Get
            Return BagExecuting.Count > 0
        End Get
    End Property

    Property Name As String = Language.Literals.SqlSentence

    Property ParseTimeSpan As TimeSpan

    Property CreationDate As Date = Date.Now
    Property StartDate As Date?
    Property EndDate As Date?
    Property Exception As Exception
    ''' <summary>
    ''' The checks run in this order, so a failed run reports Error even though Execute's Finally
    ''' also set EndDate: Exception, StartDate and EndDate all set gives Error, not Correct.
    ''' </summary>
    ReadOnly Property Status As ExecutionStatus
        Get
            If Me.Exception IsNot Nothing Then Return ExecutionStatus.Error
            If Me.StartDate Is Nothing Then Return ExecutionStatus.Waiting
            If Me.EndDate Is Nothing Then Return ExecutionStatus.Executing
            Return ExecutionStatus.Correct
        End Get
    End Property
    ReadOnly Property IsEnded As Boolean
        Get
            Return EndDate IsNot Nothing
        End Get
    End Property

    Property CronoSql As String

    ''' <summary>
    ''' Current name of CronoSql (SydadexSqlExecutionRequest is this class under its current name).
    ''' </summary>
    Property SydadexSql As String
        Get
            Return Me.CronoSql
        End Get
        Set(value As String)
            Me.CronoSql = value
        End Set
    End Property

    Private ReadOnly Property Sentences As IEnumerable(Of Sql.IStatement)

    Private ReadOnly Property TranspilingContext As EngineContext

    ''' <summary>
    ''' Wraps an already parsed statement, reusing its CronoSql text as the request's text.
    ''' </summary>
    Sub New(sentence As Sql.IStatement, context As EngineContext)
        Me.New(sentence.CronoSql, {sentence}, context)
    End Sub

    Sub New(cronoSql As String, Optional context As EngineContext = Nothing)
        ' Parses the text with TryToInstructions, and Items reads the result through EmptyIfNull.
        Me.New(cronoSql, cronoSql.TryToInstructions, context)
    End Sub

    Private Sub New(cronoSql As String, sentences As IEnumerable(Of Sql.IStatement), context As EngineContext)
        ' The request joins Bag before its fields are set, so AllRequests can list it from this
        ' point on.
        Bag.TryAdd(Me)
        Me.CronoSql = cronoSql
        Me._Sentences = sentences
        ' A missing context or missing ParseOptions is filled in here, so translation always has
        ' parse options to work with.
        If context Is Nothing Then
            context = New EngineContext
        End If
        If context.ParseOptions Is Nothing Then
            context.ParseOptions = Device.CurrentWindowsUser.DefaultParseOptions
        End If
        Me._TranspilingContext = context
    End Sub

    Private _Items As List(Of SqlExecutionRequest)
    Private ReadOnly ItemsLock As New Object

    ''' <summary>
    ''' SQL is translated only on first access and then cached. ParseTimeSpan is measured here, so
    ''' it stays zero until Items is read. Another thread reading the request meanwhile (the
    ''' execution history lists every request) waits for the translation instead of taking the
    ''' list while it is still empty.
    ''' </summary>
    Friend ReadOnly Property Items As List(Of SqlExecutionRequest)
        Get
            SyncLock ItemsLock
                If Me._Items Is Nothing Then
                    Dim started = Date.Now
                    Me._Items = New List(Of SqlExecutionRequest)
                    ' Each statement has the context's values applied and is then transpiled; one
                    ' statement can yield several items, each linked back to this request.
                    For Each sentence In Me.Sentences.EmptyIfNull
                        Dim expandedSentence = Me.TranspilingContext.ApplyValues(sentence)
                        Me._Items.AddRange(expandedSentence.Transpile(Me.TranspilingContext).Select(
                                Function(s) New SqlExecutionRequest(Me, s)))
                    Next
                    Me.ParseTimeSpan = Date.Now.Subtract(started)
                End If
            End SyncLock
            Return Me._Items
        End Get
    End Property
    Property IgnoreMaxRowsLimit As Boolean = False
    ''' <summary>
    ''' Nothing means no limit: either IgnoreMaxRowsLimit is set or the context gives no MaxRows.
    ''' </summary>
    ReadOnly Property MaxRows As Integer?
        Get
            If Me.IgnoreMaxRowsLimit Then
                Return Nothing
            Else
                Return Me.TranspilingContext?.MaxRows
            End If
        End Get
    End Property

    ReadOnly Property Catalogs As IEnumerable(Of Sql.ICatalog)
        Get
            Return (Me.TranspilingContext?.Catalogs).EmptyIfNull
        End Get
    End Property

    Property RecordsAffected As Integer?

    ReadOnly Property CatalogQuery As CommonCatalog
        Get
            ' Nothing when the text does not parse as a query with a catalog name; otherwise that
            ' name is looked up among Catalogs.
            Dim catalogName = Me.CronoSql.TryToCronoConsulta?.CatalogName
            If catalogName Is Nothing Then Return Nothing
            Return DirectCast(Me.Catalogs?.GetCatalogByName(catalogName), CommonCatalog)
        End Get
    End Property

    ReadOnly Property SQL() As String
        Get
            ' Reading Items here starts translation on first use; each item's Sql is joined in
            ' item order.
            Return Me.Items.
                Select(Function(s) New With {s, .code = s.Sql}).
                Select(Function(a) a.code).
                JoinSpacedLines
        End Get
    End Property

    ReadOnly Property SqlInfo() As String
        Get
            Dim result As New StringBuilder
            Dim catalog = Me.CatalogQuery
            Dim url = catalog.GetSqlUrl(Me.CronoSql)
            ' When the catalog supplies a URL for this text, the server's response is shown,
            ' followed by commented lines noting that origin and the URL; otherwise only items
            ' that have started contribute their SqlInfo.
            If url IsNot Nothing Then
                'el servidor genera el Sql
                result.AppendLine(catalog.GetSqlUrl(Me.CronoSql).
                                TryDownloadStringFromServer(System.Net.Http.HttpMethod.Get))
                result.AppendLine()
                result.AppendLine(Language.Literals.StatementGeneratedOnTheServer.CommentSql)
                result.AppendLine(url.ToString.CommentSql)

            Else
                For Each request In Me.Items
                    If request.StartDate IsNot Nothing Then
                        result.AppendLine(request.SqlInfo)
                    End If
                Next
            End If
            Return result.ToString
        End Get
    End Property

    ReadOnly Property Duration As TimeSpan
        Get
            If Me.EndDate IsNot Nothing Then
                Return EndDate.Value.Subtract(Me.StartDate.Value)
            Else
                Return New TimeSpan
            End If
        End Get
    End Property

    ReadOnly Property CronoSqlInfo As String
        Get
            With New StringBuilder
                .AppendLine(Me.CronoSql)
                .AppendLine()
                .AppendLine(Me.CommentInfo)
                Return .ToString
            End With
        End Get
    End Property

    ReadOnly Property SydadexSqlInfo As String
        Get
            Return Me.CronoSqlInfo
        End Get
    End Property

    ReadOnly Property CommentInfo As String
        Get
            With New StringBuilder
                .AppendLine(String.Format(Language.Literals.DoubleHyphenSqlGenerationTimeColonParameterMs, ParseTimeSpan.TotalMilliseconds.ToInt))
                ' Before the start there is only the not-started line; the end time, total seconds
                ' and record count are added only once the request has ended.
                If Me.StartDate Is Nothing Then
                    .AppendLine(Language.Literals.DoubleHypensQueryExecutionHasNotStarted)
                Else
                    .AppendLine(String.Format(Language.Literals.DoubleHyphenStartTimeColonParameter, If(StartDate Is Nothing, String.Empty, StartDate.Value.ToIsoFormatWithTime)))
                    If Me.EndDate IsNot Nothing Then
                        .AppendLine(String.Format(Language.Literals.DoubleHyphenEndTimeColonParameter, If(EndDate Is Nothing, String.Empty, EndDate.Value.ToIsoFormatWithTime)))
                        .AppendLine(String.Format(Language.Literals.DoubleHyphenTotalTimeColonParameterSeconds, Me.Duration.TotalSeconds))
                        If Me.RecordsAffected IsNot Nothing Then
                            .AppendLine(String.Format(Language.Literals.DoubleHyphenNumberOfRecordsColonParameter, Me.RecordsAffected))
                        End If
                    End If
                End If
                ' The error block is appended regardless of the timing lines, with the message
                ' passed through CommentSql.
                If Me.Exception IsNot Nothing Then
                    .AppendLine()
                    .AppendLine("-- ERROR --")
                    .AppendLine(Me.Exception.Message.CommentSql)
                    .AppendLine("-- ERROR --")
                End If
                Return .ToString
            End With
        End Get
    End Property

    Function ExecuteQuery(action As Func(Of DataTable)) As DataTable
        Dim dt = Me.Execute(action)
        ' RecordsAffected becomes the row count, and the table keeps the CronoSql text in its
        ' ExtendedProperties.
        Me.RecordsAffected = dt.Rows.Count
        dt.ExtendedProperties(ExtensionesDeDataTable.SydadexSqlProperty) = Me.CronoSql
        Return dt
    End Function

    Function ExecuteNonQuery(action As Func(Of Integer?)) As Integer?
        ' The delegate's result, which may be Nothing, is stored as RecordsAffected and returned.
        Me.RecordsAffected = Me.Execute(action)
        Return Me.RecordsAffected
    End Function

    ''' <summary>
    ''' StartDate is set before the delegate runs and EndDate in Finally, so a run that throws still
    ''' ends with both dates set; the exception is recorded for Status and rethrown unchanged.
    ''' </summary>
    Private Function Execute(Of T)(action As Func(Of T)) As T
        Try
            Me.StartDate = Date.Now
            BagExecuting.TryAdd(Me)
            RaiseExecutionStatusChanged()
            Return action.Invoke
        Catch ex As Exception
            Me.Exception = ex
            Throw
        Finally
            Me.EndDate = Date.Now
            BagExecuting.TryRemove(Me)
            RaiseExecutionStatusChanged()
        End Try
    End Function


    ''' <summary>
    ''' Only records the exception, which makes Status report Error; it neither stops commands nor
    ''' sets any dates.
    ''' </summary>
    Function Cancel(ex As Exception) As Exception
        Me.Exception = ex
        Return ex
    End Function

    Sub Cancel()
        ' Uses the backing field, so no translation is started just to cancel; clearing Command
        ' makes a repeated Cancel skip items already cancelled.
        For Each item In Me._Items.EmptyIfNull
            Dim command = item.Command
            If command IsNot Nothing Then
                CoreModule.Try(Sub() command.Cancel())
                item.Command = Nothing
            End If
        Next
    End Sub

    Private Shared Sub RaiseExecutionStatusChanged()
        RaiseEvent IsBusyChanged(CronoSqlExecutionRequest.IsBusy)
    End Sub

    Sub Archive()
        ' Hides the request from AllRequests; BagExecuting is left to Execute.
        Bag.TryRemove(Me)
    End Sub
    ReadOnly Property IsArchived As Boolean
        Get
            Return Not CronoSqlExecutionRequest.Bag.Keys.Contains(Me)
        End Get
    End Property

    ReadOnly Property IsAnonymousRequest As Boolean
        Get
            ' A request is anonymous when no @USER variable exists or its expression is DbNull;
            ' SingleOrDefault throws if more than one @USER variable is present.
            Dim userVariable = (Me.TranspilingContext?.ParseOptions?.Variables).EmptyIfNull.
                Where(Function(v) v.Name = "@USER").
                SingleOrDefault
            Return userVariable Is Nothing OrElse ExtensionesDeExpression.IsDbNull(userVariable.Expression)
        End Get
    End Property
End Class
