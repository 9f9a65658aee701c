' Runs a block of actions once for each row of a query result. Invoke checks that both the query
' and the actions are set, so nothing is queried when either is missing. It then executes the
' query and, for each row, runs the actions inside StackRowAndExecute with that row stacked on the
' engine.
Imports Crono.Sql

<SDL("FOR EACH"), Category("Programación")>
Public Class ForEachAction
    Inherits EngineAction
    Public Sub New()
    End Sub
    Public Property Items() As ICronoConsulta
#Region "Actions" 
    Private _Actions As IEnumerable(Of EngineAction)
    <Content>
    Public Property Actions() As IEnumerable(Of EngineAction)
        Get
            Return _Actions
        End Get
        Set(ByVal value As IEnumerable(Of EngineAction))
            _Actions = value
        End Set
    End Property
#End Region

    Public Overrides Sub Invoke(engine As EngineContext)
        If Items Is Nothing Then Throw New NullReferenceException(Language.Literals.NullForEachItemsExceptionMessage)
        If Actions Is Nothing Then Throw New NullReferenceException(Language.Literals.NullForEachActionsExceptionMessage)
        Logger.WriteLine(Language.Literals.ExecutingTheQuery)
        Dim data = Items.Execute(engine)
        Logger.WriteLine(String.Format(Language.Literals.RowsHaveBeenObtainedParameter, data.Rows.Count))
        Dim index As Integer = 0
        For Each row As DataRow In data.Rows
            ' The counter starts at 1 for the first row and only feeds the log message.
            index += 1
            Logger.WriteLine(String.Format(Language.Literals.ExecutingRowParameter, index))
            engine.StackRowAndExecute(row, Sub() Actions.Execute(engine))
        Next
    End Sub

End Class
