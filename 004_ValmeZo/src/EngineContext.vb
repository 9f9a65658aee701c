Imports System.IO
Imports System.Text
Imports Crono.Sql

Public Class EngineContext
    Implements IEngineContext

#Region " Constructor "

    Public Shared Function [Default]() As EngineContext
        Dim result As New EngineContext

        ' A new instance has every property Nothing, so it takes every non-enumerable setting from
        ' the environment configuration.
        result.FillWith(Config.Common.Environment)

        Return result
    End Function
#End Region

#Region " Miembros de IEngineContext "

    Public Property EtlOptions() As IEtlOptions Implements IEngineContext.EtlOptions

    Public Property ParseOptions() As IParseOptions Implements IEngineContext.ParseOptions

#End Region

#Region " Propiedades "

    <NoSerialize> Property MarkdownOptions() As MarkdownOptions

#End Region

#Region " Replacements "

    Public Property Replacements As List(Of Replacement)

    Private Property ExpressionStack As New ExpressionStack(Me)

    Dim ArchitectureVariable As New Replacement("@@ARCHITECTURE", If(Environment.Is64BitProcess, "64", "32"))

    Dim MachineNameVariable As New Replacement("@@MACHINENAME", Device.ComputerName)

#End Region

#Region " Implementación de IExpressionable "

    ''' <summary>
    ''' Pila que vive en tiempo de ejecución, que asocia nombres de variables
    ''' con sus posibles valores actuales.
    ''' </summary>
    Friend Property PredicateExpressionStack As New Stack(Of IExpression)

#End Region

#Region " IDatabaseInfo "

    ''' <summary>
    ''' Base de datos en la que se registraran logs acerca de lo que va ocurriendo en la ejecución de <paramref name="Actions"/>
    ''' </summary>
    Property Connection() As IDataSource Implements IEngineContext.Connection

    ''' <summary>
    ''' Enumera los catálogos que residen en el Connection.
    ''' </summary>
    Property Catalogs As IEnumerable(Of ICatalog) Implements IEngineContext.Catalogs

    ''' <summary>
    ''' Indica el fichero que persiste la información de los catálogos de la base de datos.
    ''' </summary>
    Property CatalogFile As IFileLocation Implements IEngineContext.CatalogFile

#End Region

    ''' <summary>
    ''' Directorio donde se guardarán descargas a la hora de encontrar 
    ''' archivos para importarlos a sql
    ''' </summary>
    Public Property DownloadsDirectory() As DirectoryInfo Implements IEngineContext.DownloadsDirectory

    Public Property DefaultTextEditor() As FileInfo Implements IEngineContext.DefaultTextEditor

    ''' <summary>
    ''' Credenciales de red a utilizar.
    ''' </summary>
    Public Property NetworkCredentials As IEnumerable(Of HostNetworkCredentials) Implements IEngineContext.NetworkCredentials

    ''' <summary>
    ''' Servidor proxy que se utiliza para acceder a internet.
    ''' </summary>
    Property Proxy As INetworkProxy Implements IEngineContext.Proxy

    ''' <summary>
    ''' Directorio donde se guardan las copias de seguridad.
    ''' </summary>
    Property BakDirectory() As DirectoryInfo Implements IEngineContext.BakDirectory

    ''' <summary>
    ''' Dirección de correo electrónico desde la que se envían los mensajes.
    ''' </summary>
    Property MailAccount() As MailConfiguration Implements IEngineContext.MailAccount

    Public Property MaxRows As Nullable(Of Integer)

    Public Property CalledActions As New List(Of EngineAction)

    Property GitHubToken As IGitHubToken Implements IEngineContext.GitHubToken

    Property AmazonKey As IAmazonKey Implements IEngineContext.AmazonKey

    Property CalendasToken As ICalendasToken Implements IEngineContext.CalendasToken

    Public ReadOnly Property AllCalledActions() As IEnumerable(Of EngineAction)
        Get
            ' Flattens the whole call tree and orders it by the start Date set in Execute.
            Return CalledActions.SelectMany(Function(a) a.AllActions).OrderBy(Function(a) a.Date)
        End Get
    End Property

    Friend Property Stack As New Stack(Of EngineAction)

    Private Property ExcepcionesYaInformadas As New List(Of Exception)

    ''' <summary>
    ''' Runs an action nested inside whatever action is running now. Top-level actions go into
    ''' CalledActions and nested ones into the parent's CalledActions, so the session keeps a call
    ''' tree. The Finally block pops the action even when it fails, which keeps Stack matched to the
    ''' real nesting.
    ''' </summary>
    Public Sub Execute(ByVal action As EngineAction)

        If action Is Nothing Then Throw New ArgumentNullException("Action")

        If Stack.Count = 0 Then
            CalledActions.Add(action)
        Else
            Stack.Peek.CalledActions.Add(action)
        End If

        Stack.Push(action)
        Try

            action.Status = ActionStatus.Executing
            action.Date = SessionInformation.UniqueNow
            action.DbLogStart(Me)
            action.Invoke(Me)

            ' Cancellation is checked only after Invoke returns. An action that was cancelled but
            ' returns normally still ends in Error status.
            If action.IsCanceled Then
                Throw New CronoException(Language.Literals.ActionCanceledByTheUser)
            End If

            action.Status = ActionStatus.Correct

        Catch ex As Exception

            ' The same exception passes through the Execute of every enclosing action. Each level
            ' marks its own action as Error, but only the first one to see it writes the message
            ' (see below).
            ex = ex.RelevantException

            action.Exception = ex
            action.Status = ActionStatus.Error

            ' Exception does not override Equals, so this is a reference check. The message is
            ' written once, by the innermost action. That list lives as long as the context.
            If Not ExcepcionesYaInformadas.Contains(ex) Then

                'Si la capa de negocio ha utilizado la ForegroundExecutionPolicy, añadira un LogMessage a esta entrada sin constancia de log con los datos pertinentes.
                'Se procura que no haya una permutación quedándose con la misma excepción cientos de veces
                action.Logger.WriteLine(ex.Message, MessageStyleEnum.Error)
                ExcepcionesYaInformadas.Add(ex)

            End If


            ' A bare Throw rethrows the caught exception, not the reduced one, so enclosing levels
            ' get it again and reduce it themselves.
            Throw

        Finally
            ' The end time uses DateTime.Now, while the start uses SessionInformation.UniqueNow.
            action.EndExecutionDate = DateTime.Now
            action.DbLogEnd()
            Stack.Pop()
        End Try

    End Sub

    Public Sub Cancel()
        ' Stack(Of T) enumerates from the top down, so LastOrDefault is the bottom entry: the
        ' outermost running action. With nothing running, nothing is cancelled.
        Me.Stack.LastOrDefault?.Cancel()
    End Sub

#Region " Logging "

    ''' <summary>
    ''' Devuelve un log en formato texto de la sesión.
    ''' </summary>
    ReadOnly Property Log() As String

        Get
            Dim sb As New StringBuilder
            sb.AppendLine(Language.Literals.FollowingActionsHaveBeenExecutedColon)
            For Each act In AllCalledActions
                sb.AppendLine(act.ToString)
            Next

            sb.AppendLine("===== LOG =====")

            ' Messages from all actions are merged into one list and sorted by time, not grouped
            ' by action.
            Dim messageList = CalledActions.SelectMany(Function(a) a.AllLogMessages).ToList.OrderBy(Function(m) m.Date).ToList

            For Each m In messageList
                sb.AppendLine(m.Text)
            Next

            Return sb.ToString
        End Get

    End Property

#End Region

    Public Function ActualLogDirectory() As DirectoryInfo

        Dim bk = BakDirectory

        If bk Is Nothing Then
            ' Without a BakDirectory there is no log directory, and callers get Nothing.
            Return Nothing
        Else
            Return bk.MonthlyDirectory
        End If

    End Function

#Region " CRONOMODEL "

#Region " IVariableRepositorio "

    Iterator Function AllReplacements() As IEnumerable(Of Replacement)

        If Replacements IsNot Nothing Then
            For Each r In Replacements
                Yield r
            Next
        End If

        Yield ArchitectureVariable

        Yield MachineNameVariable

    End Function

#End Region

    Public Property CurrentComponents As StringDictionary(Of CmlComponent)

    Public Property CurrentRequest As ServerRequest

    Public Function ContainsKey(ByVal key As String) As Boolean Implements IVariableRepository.ContainsKey
        ' Returns False for a Nothing key rather than throwing.
        Return key IsNot Nothing AndAlso ExpressionStack IsNot Nothing AndAlso ExpressionStack.ContainsKey(key)
    End Function

    Public Function Item(ByVal key As String) As IExpression Implements IVariableRepository.Item
        Return ExpressionStack.Item(key)
    End Function

    Public Function GetIfExists(key As String) As IExpression Implements IExpressionProvider.GetIfExists
        Return ExpressionStack.GetIfExists(key)
    End Function

#End Region

#Region " AddVariables "

    Public Sub AddVariables(ByVal var As ISqlVariable)
        AddVariables(var.ParamKey, var.Expression)
    End Sub

    Public Sub AddVariables(ByVal key As String, ByVal expr As IExpression)
        Dim a = New ExpressionDictionary
        a.Add(key, expr)
        AddVariables(a)
    End Sub

    ''' <summary>
    ''' Añade al inicio de <paramref name="Variables"/> una variable por cada ayuda de entrada.
    ''' </summary>
    Public Sub AddVariables(ByVal source As StringDictionary(Of String))

        Dim d = New ExpressionDictionary
        If source IsNot Nothing Then
            For Each key In source.Keys
                d.AddOrUpdate(key, source(key).ToExpression(Of String)())
            Next
        End If

        AddVariables(d)
    End Sub

    ''' <summary>
    ''' Añade al inicio de <paramref name="Variables"/> una variable por cada ayuda de entrada.
    ''' </summary>
    Public Sub AddVariables(ByVal dic As ExpressionDictionary)
        ' A Nothing dictionary is ignored, so nothing is pushed.
        If dic Is Nothing Then Return

        ExpressionStack.Push(dic)


    End Sub

    Public Sub AddVariables(ByVal dic As IEnumerable(Of ExpressionDictionary))
        For Each d In dic
            AddVariables(d)
        Next
    End Sub

    Public Sub AddVariables(ByVal queries As IEnumerable(Of ISydadexConsulta))

        If queries Is Nothing Then Return

        For Each q In queries
            AddVariables(q.ToExpressionDictionary(Me))
        Next

    End Sub

    Public Sub AddParseVariable(ByVal var As ISqlVariable)
        If ParseOptions Is Nothing Then
            Me.ParseOptions = New ParseOptions()
        End If

        ' The list is rebuilt with var appended, and it is created if missing. Duplicates are not
        ' checked.
        ParseOptions.Variables = ParseOptions.Variables.EmptyIfNull.ConcatOne(var).ToList

    End Sub

    Public Function Keys() As IEnumerable(Of String)
        Return ExpressionStack?.Keys.EmptyIfNull
    End Function


    ''' <summary>
    ''' Sustituye las variables del objeto <paramref name="query"/> por los valores actuales que hay en la pila de variables.
    ''' </summary>
    ''' <param name="query">Consulta</param>
    Public Function ApplyValues(query As ScriptNode) As IStatement Implements IExpressionProvider.ApplyValues

        If ExpressionStack IsNot Nothing Then
            query = ExpressionStack.Dictionary.ApplyValues(query, Connection.ActualDialect).ToInstruction
        End If

        Return query
    End Function

    Public Sub StackAndExecute(dic As ExpressionDictionary, action As Action)
        AddVariables(dic)
        Try
            action.Invoke
        Finally
            ' The action must leave the variable stack as it found it. If another entry is on top,
            ' this throws, and that exception replaces any exception the action raised. dic must
            ' not be Nothing, because AddVariables pushes nothing in that case.
            If ExpressionStack.Pop IsNot dic Then
                Throw New NotExpectedException
            End If
        End Try
    End Sub

    Public Function StackAndExecuteFunction(Of T)(dic As ExpressionDictionary, action As Func(Of T)) As T
        AddVariables(dic)
        Try
            Return action.Invoke
        Finally
            If ExpressionStack.Pop IsNot dic Then
                Throw New NotExpectedException
            End If
        End Try
    End Function

    Public Sub StackAndExecute(props As IEnumerable(Of ISqlVariable), action As Action)

        Dim dic As New ExpressionDictionary
        For Each p In props
            dic.Add(p.Name, p.Expression)
        Next

        StackAndExecute(dic, action)

    End Sub

    Public Sub StackRowAndExecute(row As DataRow, action As Action)

        Dim dic = row.ToExpressionDictionary

        StackAndExecute(dic, action)

    End Sub

    Public ReadOnly Property ExpressionDictionary As ExpressionDictionary Implements IExpressionProvider.ExpressionDictionary
        Get
            Return ExpressionStack.Dictionary
        End Get
    End Property

#End Region

#Region " Fill "

    ''' <summary>
    ''' Rellena las propiedades nulas de la propia instancia con la información
    ''' contenida en <paramref name="engine2"/>.
    ''' </summary>
    Public Sub FillWith(engine2 As IEngineContext)

        ' Only properties that are still Nothing here are filled. Enumerable properties are never
        ' copied, and a Nothing value in engine2 never overwrites.
        For Each prop In GetType(IEngineContext).GetAllProperties.Where(
            Function(p) Not p.PropertyType.IsEnumerableType AndAlso
                        p.IsNull(Me)
        )

            Dim v = prop.Get(engine2)

            If v IsNot Nothing Then
                prop.Set(Me, v)
            End If

        Next

    End Sub

#End Region

    Public ReadOnly Property AllCronoSqlExecuted As IEnumerable(Of String)
        Get
            ' Requests that never started have no StartDate and are left out.
            Return AllCalledActions.SelectMany(Function(a) a.AllSydadexSqlRequests).
                Where(Function(r) r.StartDate.HasValue).
                OrderBy(Function(r) r.StartDate).
                Select(Function(r) r.CronoSql).SkipNulls
        End Get
    End Property

    Public ReadOnly Property AllSqlExecuted As IEnumerable(Of String)
        Get
            Return AllCalledActions.SelectMany(Function(a) a.AllExecutedSqlRequests).
                OrderBy(Function(r) r.StartDate).
                Select(Function(r) r.Sql)
        End Get
    End Property

    Public ReadOnly Property AssemblyShortDescription As String Implements IEngineContext.AssemblyShortDescription
        Get
            Return EntryAssembly.ShortDescription
        End Get
    End Property

End Class
