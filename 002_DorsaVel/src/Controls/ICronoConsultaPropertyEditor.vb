' Edits an ICronoConsulta property. Edit opens the CronoSQL query editor with the current query
' and engine context. Show Values opens a values panel for the query over the node's connection,
' and Clear empties the property. The shown text is the query's SQL on one line, shortened when
' long.
Imports System.Reflection
Imports ValmeZo
Imports Crono.Sql
Imports DorsaVel.Controls
Imports DorsaVel.Paneles

Namespace Controls
    Public Class ICronoConsultaPropertyEditor
        Inherits PropertyEditor(Of ICronoConsulta)

        Private ShowValuesCommand As Comando

        Public Sub New(obj As Object)
            MyBase.New(obj)
            ' Show Values is enabled only while a query is set. Its lambda reads
            ' Node.EngineContext.Connection when the command runs, not at construction.
            ShowValuesCommand = New Comando(Common.Language.Literals.ShowValues, Sub() PanelValores.Mostrar(Node.EngineContext.Connection, Value?.CronoSql), Function() Value IsNot Nothing)
        End Sub

        Public Sub New(obj As Object, node As InstanceNode)
            MyBase.New(obj, node)
            ShowValuesCommand = New Comando(Common.Language.Literals.ShowValues, Sub() PanelValores.Mostrar(Node.EngineContext.Connection, Value?.CronoSql), Function() Value IsNot Nothing)
        End Sub

        Public Sub New(prop As PropertyInfo, obj As Object, node As InstanceNode)
            MyBase.New(prop, obj, node)
            ShowValuesCommand = New Comando(Common.Language.Literals.ShowValues, Sub() PanelValores.Mostrar(Node.EngineContext.Connection, Value?.CronoSql), Function() Value IsNot Nothing)
        End Sub

        Public Overrides Function ShowEditor(t As Type) As Object
            Return PanelEditorCronoSQL.EditQuery(Value, EngineContext)
        End Function

        Public Overrides Function Commands() As IEnumerable(Of Comando)
            Return {EditCommand, ShowValuesCommand, ClearCommand}
        End Function

        Public Overrides Sub OnDoubleClick()
            EditValue()
        End Sub

        ''' <summary>
        ''' Re-raising CanExecuteChanged keeps the Show Values enabled state in step with the value.
        ''' </summary>
        Protected Overrides Sub RaiseValueChanged()
            MyBase.RaiseValueChanged()
            ShowValuesCommand.RaiseCanExecuteChanged()
        End Sub

        Public Overrides Function DisplayText() As String
            Dim result As String
            result = Value?.SQL.EnUnaLinea()
            ' Text over 60 characters is cut to its first 50, trimmed, and given an ellipsis, so
            ' 75 characters become at most 53. Exactly 60 characters pass unchanged. A null query
            ' yields Nothing, because the comparison is then not True.
            If result?.Length > 60 Then Return result.Left(50).Trim & "..."
            Return result
        End Function

    End Class
End Namespace
