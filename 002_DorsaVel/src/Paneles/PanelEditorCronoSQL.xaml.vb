Imports ValmeZo
Imports ValmeZo.Language
Imports Crono.Sql
Imports DorsaVel.Controls
Imports DevExpress.Xpf.Bars
Imports DevExpress.Xpf.Ribbon
Imports System.IO
Imports System.Threading.Tasks
Imports System.Windows.Controls
Imports System.Windows.Input

Namespace Paneles

''' <summary>
''' Esta clase representa un panel que se utiliza para editar código CronoSQL.
''' Se abre utilizando los métodos: <see cref="PanelEditorCronoSQL.EditCronoSql(String, EngineContext)"/>
''' </summary>
Partial Public Class PanelEditorCronoSQL
    Inherits PanelBase

#Region "Propiedades"
    ''' <summary>
    ''' Vista actual del panel.
    ''' </summary>
    Public Property Vista As VistasEditorSql

    Public Property EngineContext As EngineContext

    Public Property DataTable As DataTable

    Public Property ShowTabs As Boolean

    Public Property Action As ExecuteTelviZoCodeAction

    Public Property SelectedTab As TabsResultItem

    ''' <summary>
    ''' Permite saber que tipo de código se está editando y verificar
    ''' que se cumple el tipo correcto.
    ''' </summary>
    Public Property ValidateCodeType As PanelEditorCronoSqlCodeTypes

    ''' <summary>
    ''' En caso de que <see cref="ValidateCodeType"/> sea <see cref="PanelEditorCronoSqlCodeTypes.CreateTable"/>,
    ''' <see cref="PanelEditorCronoSqlCodeTypes.CreateFunction"/> o <see cref="PanelEditorCronoSqlCodeTypes.CreateProcedure"/>,
    ''' mide que coincida con el nombre (opcional).
    ''' </summary>
    Public ReadOnly Property NameOfCreate As String

    Private ReadOnly Replacements As IEnumerable(Of Replacement)

    Private ReadOnly PopupMenu As New PopupMenu
#End Region

    Private Sub New(options As PanelEditorCronoSqlOptions, engine As EngineContext)
        ' The title depends on the code type: a query gets the SQL query editor title, and every
        ' other type gets the CronoSQL editor title.
        MyBase.New(If(options.ValidateCodeType = PanelEditorCronoSqlCodeTypes.Query, Literals.SqlQueryEditor, Literals.CronoSqlEditor))

        InitializeComponent()

        Me.CronoSQL = options.CronoSql
        Me.EngineContext = engine
        Me.ValidateCodeType = options.ValidateCodeType
        ' NameOfCreate is read-only, so it is set through its backing field, and only in this
        ' constructor.
        _NameOfCreate = options.NameOfCreate
        Replacements = options.Replacements
        Me.MostrarBtnAceptar = options.ShowAcceptButton
        Me.MostrarBtnCancelar = options.ShowCancelButton

        Me.DataContext = New Clon(Me)
        ' The menu starts empty. Its items are rebuilt on every right click in
        ' OnEditorMouseRightButtonUp.
        BarManager.SetDXContextMenu(CronoSqlEditor, PopupMenu)
        Me.AcceptIconVisible = False
    End Sub

    Private Sub PanelBase_Loaded(sender As Object, e As System.Windows.RoutedEventArgs)
        Me.Vista = VistasEditorSql.CronoSql
        ' SQL and Diagram are only computed for their own view, so they need this notification to
        ' be read again after the view changes.
        Me.NotifySomePropertiesMightHaveChanged()
    End Sub

#Region "Crono-Sql-Sql"
    ''' <summary>
    ''' Obtiene o establece el texto del editor de <see cref="CronoSqlEditor"/>
    ''' </summary>
    ''' <value>
    ''' Se trata de otra forma de acceder a esa propiedad mediante el binding, 
    ''' pero que no hace lentos los enlaces y su actualización en cada pulsación de tecla.
    ''' </value>
    Public Property CronoSQL As String
    ''' <summary>
    ''' Traduce el código CronoSql a código Sql y lo obtiene.
    ''' </summary>
    Public ReadOnly Property SQL As String
        Get
            ' The translation runs only while the Sql view is shown, so refreshing bindings in
            ' other views never parses the code.
            If Me.Vista = VistasEditorSql.Sql Then
                Return ParseCronoSql()
            End If
            Return Nothing
        End Get
    End Property

    Private Function ParseCronoSql() As String
        Try
            Return Parse(Me.CronoSQL, Me.ValidateCodeType, Me.NameOfCreate)
        Catch ex As Exception
            ' A parse error leaves the read-only SQL editor empty. The error itself is reported by
            ' Verify, not here.
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Obtiene el contenido <see cref="CronoSQL"/> en forma estructurada.
    ''' </summary>
    ''' <value>Si la vista no es el diagrama o el código no es una consulta, devuelve <c>Nothing</c></value>
    Public ReadOnly Property Diagram As IDiagram
        Get
            If Me.Vista = VistasEditorSql.Diagram Then
                Try
                    ' Only a single select has a diagram. Any other code, or a parse error, gives
                    ' Nothing.
                    Dim consulta = ParseSingleSelect(Me.CronoSQL, Nothing)
                    Return consulta.Diagram
                Catch ex As Exception
                    'Si no es una consulta pues no lo muestra nada
                End Try
            End If
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' Realiza la ejecución del código mostrando en los diferentes tabs los 
    ''' resultados.
    ''' </summary>
    Public Property ExecuteCommand As Comando = New Comando(
        Sub() Execute()) With {.Name = Literals.Execute}
    Public Property VerifyCommand As Comando = New Comando(
        Sub() UserInteraction.Box(Verify)) With {.Name = Literals.Verify}

    Private Async Sub Execute()
        If EngineContext?.Connection IsNot Nothing Then
            Dim selection = CronoSqlEditor.Selection
            Dim code As String = Nothing
            ' The selected text is run if there is any; otherwise the whole editor text is run.
            If selection.SelectedText.IsNullOrEmpty Then
                code = Me.CronoSQL
            Else
                code = selection.SelectedText
            End If
            Dim file As FileInfo = Nothing
            Dim codeAction As New ExecuteTelviZoCodeAction(code, Literals.CronoSqlEditor, file) With {.Replacements = Replacements}
            Try
                ' The engine runs on a worker thread. The code after the Await continues on the UI
                ' thread, where the bound properties are set.
                Await Task.Run(Sub() EngineContext.Execute(codeAction))
                Me.SelectedTab = TabsResultItem.Result
            Catch ex As Exception
                Me.SelectedTab = TabsResultItem.Messages
            End Try
            ' The action is stored whether execution succeeded or failed, so the tabs always show
            ' its output. On failure the Messages tab is selected instead of Result.
            Me.Action = codeAction
            Me.ShowTabs = True
            Me.NotifySomePropertiesMightHaveChanged()
        Else
            UserInteraction.BoxWarning(Literals.TheConnectionIsNotDefined)
        End If
    End Sub
#End Region

    ''' <summary>
    ''' Realiza el check de <see cref="CronoSQL"/> con <see cref="ValidateCodeType"/>.
    ''' </summary>
    Public Function Verify() As ExecutionResult
        Return CheckCronoSql(Me.CronoSQL, Me.ValidateCodeType, Me.EngineContext, Me.NameOfCreate)
    End Function

    ''' <summary>
    ''' Verifica el código CronoSQL. En caso de que <see cref="EngineContext.Connection"/> esté definido
    ''' y el código sea una consulta, además se compila el código Sql y se verifica en la conexión.
    ''' </summary>
    Public Shared Function CheckCronoSql(cronoSql As String, codeType As PanelEditorCronoSqlCodeTypes, engine As EngineContext,
                                         Optional nameOfCreate As String = Nothing) As ExecutionResult
        Dim sql As String
        Try
            sql = Parse(cronoSql, codeType, nameOfCreate)
        Catch ex As Exception
            Return New ExecutionResult(Literals.ThereIsASyntaxError, ex)
        End Try

        Dim VerificationError As Exception = Nothing
        If engine?.Connection IsNot Nothing Then
            ' Only a valid select is checked on the connection. Tables, procedures, functions and
            ' expressions pass once they parse.
            If cronoSql.IsValidSelect Then
                VerificationError = engine.Connection.VerifyQuery(sql)
            End If
        End If

        If VerificationError Is Nothing Then
            Return New ExecutionResult(Literals.TheSQLStatementIsCorrect, ExecutionResultType.Correct)
        Else
            Return New ExecutionResult(VerificationError)
        End If
    End Function

    Private Shared Function Parse(cronoSql As String, codeType As PanelEditorCronoSqlCodeTypes, nameOfCreate As String) As String
        Dim Sentences = cronoSql.ToInstructions
        If codeType = PanelEditorCronoSqlCodeTypes.Query Then
            ' A query must be exactly one statement, and it must be a query. For example, two
            ' selects separated into two instructions fail here.
            If Sentences.Count <> 1 Then
                Throw New CronoException(Literals.ASingleQueryMustBeUsed)
            End If
            If Not TypeOf Sentences.Single Is ICronoConsulta Then
                Throw New CronoException(Literals.TheExpressionMustBeAQuery)
            End If
        ElseIf codeType = PanelEditorCronoSqlCodeTypes.CreateTable Then
            PanelEditorCronoSQL.CheckCreate(Sentences, InstructionType.CreateTable, nameOfCreate)
        ElseIf codeType = PanelEditorCronoSqlCodeTypes.CreateProcedure Then
            PanelEditorCronoSQL.CheckCreate(Sentences, InstructionType.CreateProcedure, nameOfCreate)
        ElseIf codeType = PanelEditorCronoSqlCodeTypes.CreateFunction Then
            PanelEditorCronoSQL.CheckCreate(Sentences, InstructionType.CreateFunction, nameOfCreate)
        ElseIf codeType = PanelEditorCronoSqlCodeTypes.Statement AndAlso Sentences.Count <> 1 Then
            Throw New CronoException(Literals.ASingleQueryMustBeUsed)
        ElseIf codeType = PanelEditorCronoSqlCodeTypes.Process AndAlso Not TypeOf Sentences.LastOrDefault Is ICronoConsulta Then
            Throw New CronoException(Literals.TheExpressionMustBeAQuery)
        End If
        ' All statements are translated and joined, so for creates and queries the result comes
        ' from the single checked statement.
        Return Sentences.Transpile(Nothing).JoinSpacedLines
    End Function

    Private Shared Sub CheckCreate(sentences As IEnumerable(Of IStatement), createType As InstructionType, nameOfCreate As String)
        ' Exactly one statement of the expected create type is required. The error message names
        ' the matching SQL keyword.
        If sentences.Count <> 1 OrElse sentences.Single.Type <> createType Then
            Dim text As String = Nothing
            If createType = InstructionType.CreateProcedure Then
                text = "CREATE PROCEDURE"
            ElseIf createType = InstructionType.CreateFunction Then
                text = "CREATE FUNCTION"
            Else
                text = "CREATE TABLE"
            End If
            Throw New CronoException(String.Format(ValmeZo.Language.Literals.TheExpressionMustBeAParameter, text))
        End If
        ' The name is checked only when one was given. It is compared with EsEquivalente against
        ' the full name of the main identifier.
        If nameOfCreate.IsNotNullOrEmpty AndAlso Not sentences.Single.MainIdentifier.FullName.EsEquivalente(nameOfCreate) Then
            Throw New CronoException(String.Format(ValmeZo.Language.Literals.TheNameOfTheCreateMustBeParameterBetweenQuotes, nameOfCreate))
        End If
    End Sub

    Protected Sub OnEditorMouseRightButtonUp(sender As Object, e As MouseButtonEventArgs) Handles CronoSqlEditor.MouseRightButtonUp
        If EngineContext IsNot Nothing Then
            Dim pt = CronoSqlEditor.ScreenToText(e.GetPosition(CronoSqlEditor))

            ' The items are cleared first, so entries built for the word under the previous click
            ' never remain.
            PopupMenu.Items.Clear()

            Dim text = CronoSqlEditor.GetTextAt(pt)
            ' Only a dotted word offers table previews. For example, dbo.Ventas gives "SELECT TOP
            ' 1000 * FROM dbo.Ventas".
            If Not text.IsNullOrEmpty AndAlso text.Contains(".") Then
                PopupMenu.Items.Add(DXFunctions.CrearBarItem(CreateShowTableValuesCommand("SELECT TOP 1000", $"SELECT TOP 1000 * FROM {text}")))
                PopupMenu.Items.Add(DXFunctions.CrearBarItem(CreateShowTableValuesCommand("SELECT", $"SELECT * FROM {text}")))
                PopupMenu.Items.Add(DXFunctions.CrearBarItem(CreateShowTableValuesCommand("SELECT count(*)", $"SELECT count(*) FROM {text}")))
            End If
        End If
    End Sub

    Private Function CreateShowTableValuesCommand(titulo As String, sql As String) As Comando
        Return New Comando(titulo,
        Sub()
            ' The connection is read when the command runs, not when the menu is built.
            PanelValores.MostrarNoModal(EngineContext.Connection, sql)
        End Sub, Nothing)
    End Function

#Region "Override"
    Public Overrides Function GuardarCambios() As Boolean
        ' The changes count as accepted only when verification is Ok. Otherwise the result is
        ' shown to the user and False is returned.
        Dim result = Verify
        If result.ResultType = ExecutionResultType.Correct Then
            Return True
        Else
            UserInteraction.Box(result)
            Return False
        End If

    End Function

    ''' <summary>
    ''' Abre el panel <see cref="PanelEditorCronoSQL"/> estableciendo el valor <paramref name="exp"/>.
    ''' Si la expresión fue aceptada con <see cref="GuardarCambios"/>,
    ''' lo devuelve como una expresión. En caso de no ser aceptado, se devuelve el valor <paramref name="exp"/>. 
    ''' </summary>
    Public Shared Function EditQuery(exp As ICronoConsulta, context As EngineContext) As ICronoConsulta
        Dim options As New PanelEditorCronoSqlOptions With {
            .CronoSql = exp?.CronoSql,
            .ValidateCodeType = PanelEditorCronoSqlCodeTypes.Query
        }
        Dim result = Show(options, context)
        If result.IsAccepted Then
            ' The Query type makes verification require a single query, so accepted text is parsed
            ' again as one select.
            Return ParseSingleSelect(result.Value, Nothing)
        Else
            ' If the panel is cancelled, the original object is returned unchanged, even when it
            ' is Nothing.
            Return exp
        End If
    End Function

    ''' <summary>
    ''' Abre el panel <see cref="PanelEditorCronoSQL"/> estableciendo el valor <paramref name="exp"/>.
    ''' Si la expresión fue aceptada con <see cref="GuardarCambios"/>,
    ''' lo devuelve como una expresión. En caso de no ser aceptado, se devuelve el valor <paramref name="exp"/>. 
    ''' </summary>
    Public Shared Function EditExpression(exp As IExpression, context As EngineContext) As IExpression
        Dim options As New PanelEditorCronoSqlOptions With {
            .CronoSql = exp?.CronoSql,
            .ValidateCodeType = PanelEditorCronoSqlCodeTypes.Expression
        }
        Dim result = Show(options, context)
        If result.IsAccepted Then
            Return result.Value.ToExpression(Nothing)
        Else
            Return exp
        End If
    End Function

    ''' <summary>
    ''' Abre el panel <see cref="PanelEditorCronoSQL"/> estableciendo el valor <paramref name="cronoSql"/>.
    ''' Si la expresión fue aceptada con <see cref="GuardarCambios"/>,
    ''' lo devuelve como una cadena cronosql. En caso de no ser aceptado, se devuelve el valor <paramref name="cronoSql"/>. 
    ''' </summary>
    Public Shared Function EditCronoSql(cronoSql As String, context As EngineContext) As String
        ' No code type is set, so the enum's default value applies for validation.
        Dim result = Show(New PanelEditorCronoSqlOptions With {
            .CronoSql = cronoSql
        }, context)
        If result.IsAccepted Then
            Return result.Value
        Else
            Return cronoSql
        End If
    End Function

    ''' <summary>
    ''' Muestra el panel <see cref="PanelEditorCronoSQL"/> con los parámetros de <paramref name="options"/>
    ''' y lo devuelve como una cadena cronosql.
    ''' </summary>
    Public Shared Function Show(options As PanelEditorCronoSqlOptions, context As EngineContext) As PanelResult(Of String)
        Dim panel As New PanelEditorCronoSQL(options, context)

        ' When the window is accepted, the editor text is returned as it stands after
        ' verification.
        If VentanaBase.MostrarVentana(panel) Then
            Return New PanelResult(Of String)(panel.CronoSQL, True)
        Else
            Return PanelResult(Of String).Cancelled
        End If
    End Function
#End Region

End Class

End Namespace
