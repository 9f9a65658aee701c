' Shows one SQL execution request in a window. Show builds the panel, and the private constructor
' copies the request's status, both SQL texts and its exception into the panel through Update. The
' commands let the user refresh that copy, view the stored exception, or verify the diagram's
' joins.
Imports ValmeZo.Language
Imports ValmeZo
Imports Crono.Sql

Namespace Paneles
Public Class PanelSqlExecutionRequest
    Inherits PanelBase
    'Vistas
    Public Property Vista As VistasEditorSql
    Public Property Exception As Exception
    Public Property Catalog As ICommonCatalog
    Private ActionCurrentStatus As ExecutionStatus
    Private ReadOnly ExecutionRequest As CronoSqlExecutionRequest
    Public ReadOnly Property CheckJoinsCommand As Comando = New Comando(Sub() CheckJoins())
    Public ReadOnly Property ShowErrorCommand As Comando = New Comando(Sub() ShowError(), Function() Exception IsNot Nothing)
    ''' <summary>
    ''' Enabled only while the last copied status is Waiting or Executing, so once Update reads any
    ''' other status the command turns itself off.
    ''' </summary>
    Public ReadOnly Property UpdateCommand As Comando = New Comando(Sub() Update(), Function() ActionCurrentStatus = ExecutionStatus.Waiting OrElse ActionCurrentStatus = ExecutionStatus.Executing)
    Private Sub New(ByVal log As CronoSqlExecutionRequest)
        MyBase.New(ValmeZo.Language.Literals.ShowSql)
        InitializeComponent()
        ExecutionRequest = log
        ' Fills the editors and Exception before DataContext is assigned, so the bindings start
        ' from the request's current values.
        Update()
        Catalog = log.CatalogQuery
        DataContext = New Clon(Me)
        MostrarBtnAceptar = False
        MostrarBtnCancelar = False
    End Sub
    Private Sub PanelBase_Loaded(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        Vista = VistasEditorSql.Sql
        Me.NotifySomePropertiesMightHaveChanged
    End Sub
    Private Sub CheckJoins()
        ' IsNullOrEmpty covers both a missing and an empty join list, so the loop only runs when
        ' there is at least one join.
        If Diagram.Joins.IsNullOrEmpty Then
            Return
        End If
        For Each Join As JoinBase In Diagram.Joins
            Join.Verify
        Next
    End Sub
    Private Sub ShowError()
        UserInteraction.Box(Exception)
    End Sub

    Private Sub Update()
        ActionCurrentStatus = ExecutionRequest.Status
        cronoSQL.Text = ExecutionRequest.CronoSqlInfo
        SQL.Text = ExecutionRequest.SqlInfo
        Exception = ExecutionRequest.Exception
        ' Moves each editor to its last line, so the newest text is in view after every refresh.
        cronoSQL.Source.MoveToLine(cronoSQL.Lines.Count, 10)
        SQL.Source.MoveToLine(SQL.Lines.Count, 10)
    End Sub
    Public Shared Sub Show(ByVal log As CronoSqlExecutionRequest)
        VentanaBase.MostrarVentana(New PanelSqlExecutionRequest(log))
    End Sub

End Class
End Namespace
