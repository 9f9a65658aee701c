' Edits properties whose value is an IExpressionOfValue, which holds either a plain ObjectValue or
' an Expression. While there is no expression, display and in-place editing go to a lazily built
' editor for the argument type, and its Value changes are wrapped back into the expression type.
' Once an expression is set, the value is shown as green CronoSql text. Dialogs are chosen by the
' requested type: a query editor, an expression editor or the argument editor's own dialog, and a
' constant result is folded back into a plain value. Every value change discards the argument
' editor so it is rebuilt from the new value.
Imports Crono.Sql
Imports ValmeZo
Imports ValmeZo.Language
Imports DorsaVel.Paneles
Imports System.Windows
Imports System.ComponentModel
Imports System.Windows.Media
Imports DorsaVel.Converters

Namespace Controls

    ''' <summary>
    ''' Values are handled as IExpressionOfValue; the concrete expression type comes from the
    ''' editor's Type at run time.
    ''' </summary>
    Public MustInherit Class IExpresionOfPropertyEditor(Of T As IExpressionOfValue)
        Inherits PropertyEditor(Of IExpressionOfValue)

        Public Shared ReadOnly ExpressionForeground As Brush

        Shared Sub New()
            ' Frozen so the one shared brush is immutable and usable from any thread.
            ExpressionForeground = New SolidColorBrush(Colors.ForestGreen)
            ExpressionForeground.Freeze()
        End Sub

        Public Overrides ReadOnly Property ValueForeground As Brush
            Get
                If Value?.Expression IsNot Nothing Then
                    Return ExpressionForeground
                End If
                Return MyBase.ValueForeground
            End Get
        End Property

        Public Sub New(obj As Object)
            MyBase.New(obj)
        End Sub

        Public Sub New(obj As Object, node As InstanceNode)
            MyBase.New(obj, node)
        End Sub

        Public Sub New(prop As System.Reflection.PropertyInfo, obj As Object, node As InstanceNode)
            MyBase.New(prop, obj, node)
        End Sub

        ''' <summary>
        ''' Declared WithEvents so the handler follows whichever instance is assigned; setting it to
        ''' Nothing also unhooks the old instance.
        ''' </summary>
        Private WithEvents _ArgumentTypeEditor As PropertyEditor

        Public ReadOnly Property ArgumentTypeEditor As PropertyEditor
            Get
                ' Built on first access. If no editor exists for the argument type the field stays
                ' Nothing and the lookup is repeated on every access.
                If _ArgumentTypeEditor Is Nothing Then
                    CreateArgumentTypeEditor()
                End If
                Return _ArgumentTypeEditor
            End Get
        End Property

        Private Sub CreateArgumentTypeEditor()
            ' Seeds the found editor with ObjectValue, or with Nothing when there is no value.
            Dim editorType = Crono.Sql.ExtensionesDeType.FindConstruction(Type.GenericArgumentType, GetType(PropertyEditor(Of )))
            If editorType IsNot Nothing Then
                Dim v As Object = Nothing
                If Value IsNot Nothing AndAlso Value.ObjectValue IsNot Nothing Then
                    v = Value.ObjectValue
                End If
                _ArgumentTypeEditor = CType(editorType.InvokeConstructor(v, Node), PropertyEditor)
            End If
        End Sub

        Friend Overrides Sub StartEditMode()
            ArgumentTypeEditor?.StartEditMode()
        End Sub

        Friend Overrides Sub EndEditMode(acceptChanges As Boolean)
            ArgumentTypeEditor?.EndEditMode(acceptChanges)
        End Sub

        ''' <summary>
        ''' In-place editing needs an argument editor, so a value without one can only be changed
        ''' through the dialogs.
        ''' </summary>
        Public Overrides Function AllowEditMode()
            Return ArgumentTypeEditor IsNot Nothing AndAlso CBool(ArgumentTypeEditor.AllowEditMode())
        End Function

        Protected Overridable Function ShowArgumentEditorView() As Boolean
            ' With no expression the argument editor's view is shown. With an expression it is
            ' shown only while that editor is in edit mode; otherwise the base view shows the
            ' expression.
            If ArgumentTypeEditor Is Nothing OrElse Value?.Expression IsNot Nothing Then
                Return ArgumentTypeEditor IsNot Nothing AndAlso ArgumentTypeEditor.IsInEditMode
            Else
                Return True
            End If
        End Function

        Protected Overrides Function GetDisplayView() As FrameworkElement
            If ShowArgumentEditorView() Then
                Return ArgumentTypeEditor.DisplayView
            Else
                Return MyBase.GetDisplayView()
            End If
        End Function

        Public Overrides Function ShowEditor(t As System.Type) As Object
            ' Start value for the dialogs: Nothing when there is no value, the plain value turned
            ' into an expression, or the existing expression.
            Dim e As IExpression = Nothing
            If Value IsNot Nothing Then
                If Value?.Expression Is Nothing Then
                    e = CronoConvert.CreateExpression(Value.ObjectValue)
                Else
                    e = Value.Expression
                End If
            End If
            Dim result As Object
            If t Is GetType(ICronoConsulta) Then
                result = PanelEditorCronoSQL.EditExpression(e, EngineContext)
            ElseIf t Is GetType(IExpressionOfValue) OrElse ArgumentTypeEditor Is Nothing Then
                result = PanelEditorDeExpresiones.EditarExpresion(e)
            Else
                result = ArgumentTypeEditor.ShowEditor(ArgumentTypeEditor.Type)
                ' A result equal to the argument editor's current value is mapped back to e, so
                ' the reference check below sees no change and Value is returned.
                If CBool(AreEqualConverter.Singleton.Convert(ArgumentTypeEditor.GetValue(), Nothing, result, Nothing)) Then
                    result = e
                End If
            End If
            ' Reference comparison: a dialog that hands back the same expression instance counts
            ' as no change.
            If e IsNot result Then
                Try
                    Dim n As IExpressionOfValue = CType(Crono.Sql.ExtensionesDeType.CreateFrom(Type, result, Nothing), IExpressionOfValue)
                    ' Constant expressions are folded. For example, the constant 5 for an
                    ' expression of Integer is stored as ObjectValue 5 with no Expression, so it
                    ' shows in the argument editor instead of as green text. A constant evaluating
                    ' to Nothing, or to an unassignable type, stays an expression.
                    If TypeOf result Is IExpression AndAlso CType(result, IExpression).IsConstant Then
                        Dim v = CType(result, IExpression).Evaluate(New EngineContext())
                        If Type?.GenericArgumentType IsNot Nothing AndAlso Type.GenericArgumentType.IsAssignableFrom(v?.GetType) Then
                            n.ObjectValue = v
                            n.Expression = Nothing
                        End If
                    End If
                    Return n
                Catch ex As Exception
                    ' Logged only outside development builds. The user is told, and the current
                    ' Value is returned.
                    If EntryAssembly.IsDevelopment = False Then ex.LogException()
                    UserInteraction.Box(Literals.CouldNotAssignValue, ex)
                    Return Value
                End Try
            Else
                Return Value
            End If
        End Function

        ''' <summary>
        ''' A Value change in the argument editor is wrapped into the expression type and stored;
        ''' other property changes are relayed so bound views refresh.
        ''' </summary>
        Private Sub OnArgumenTypeEditorPropertyChanged(sender As Object, e As PropertyChangedEventArgs) Handles _ArgumentTypeEditor.PropertyChanged
            If e.PropertyName = NameOf(Value) Then
                SetValue(Crono.Sql.ExtensionesDeType.CreateFrom(Type, ArgumentTypeEditor.GetValue(), Nothing))
            Else
                RaisePropertyChanged(e.PropertyName)
            End If
        End Sub

        Public Overrides Sub OnDoubleClick()
            EditValue()
        End Sub

        Protected Overrides Sub RaiseValueChanged()
            ' The old argument editor leaves edit mode without accepting and is then dropped, so
            ' the next access rebuilds it from the new value. Views and the foreground are
            ' refreshed afterwards because both depend on it.
            ArgumentTypeEditor?.EndEditMode(False)
            _ArgumentTypeEditor = Nothing
            MyBase.RaiseValueChanged()
            RaiseViewsChanged()
            RaisePropertyChanged(NameOf(ValueForeground))
        End Sub

        Public Overrides Function Commands() As IEnumerable(Of Comando)
            Return {EditCommand, EditAsExpression, EditAsQueryCommand, ClearCommand}
        End Function

        Private Overloads Sub EditValue(valueType As Type)
            Dim resul = ShowEditor(valueType)
            ' Stores only a result that differs from Value, which avoids a change that would
            ' rebuild the argument editor.
            If Not AreEqualConverter.Singleton.Convert(resul, Nothing, Value, Nothing) Then
                SetValue(resul)
            End If
        End Sub

        Public Overrides Function DisplayText() As String
            ' Expressions show their CronoSql text. Plain values show the argument editor's text,
            ' which is Nothing when there is no argument editor. Without a bound property the base
            ' text is used.
            If [Property] IsNot Nothing Then
                If Value?.Expression IsNot Nothing Then
                    Return Value.Expression.CronoSql
                Else
                    Return ArgumentTypeEditor?.DisplayText()
                End If
            End If
            Return MyBase.DisplayText()
        End Function

        ''' <summary>
        ''' Per-instance commands, each calling EditValue with the type that makes ShowEditor pick
        ''' the query or the expression dialog.
        ''' </summary>
        Public ReadOnly EditAsQueryCommand As New Comando(Literals.EditQuery, Sub() EditValue(GetType(ICronoConsulta)))

        Public ReadOnly EditAsExpression As New Comando(Literals.EditExpression, Sub() EditValue(GetType(IExpressionOfValue)))
    End Class

    ''' <summary>
    ''' Editor for plain IExpressionOfValue properties; it adds nothing to the generic base.
    ''' </summary>
    <DefaultClass>
    Public Class IExpressionOfPropertyDefaultEditor
        Inherits IExpresionOfPropertyEditor(Of IExpressionOfValue)
        Public Sub New(obj As Object)
            MyBase.New(obj)
        End Sub

        Public Sub New(obj As Object, node As InstanceNode)
            MyBase.New(obj, node)
        End Sub

        Public Sub New(prop As System.Reflection.PropertyInfo, obj As Object, node As InstanceNode)
            MyBase.New(prop, obj, node)
        End Sub

    End Class

    Public Class IExpresionOfBooleanPropertyEditor
        Inherits IExpresionOfPropertyEditor(Of IExpression(Of Boolean))
        Public Sub New(obj As Object)
            MyBase.New(obj)
        End Sub

        Public Sub New(obj As Object, node As InstanceNode)
            MyBase.New(obj, node)
        End Sub

        Public Sub New(prop As System.Reflection.PropertyInfo, obj As Object, node As InstanceNode)
            MyBase.New(prop, obj, node)
        End Sub

        Protected Overrides Function ShowArgumentEditorView() As Boolean
            ' A Nothing value shows the base view instead of an argument editor.
            Return Value IsNot Nothing AndAlso MyBase.ShowArgumentEditorView()
        End Function

        Public Overrides Sub OnDoubleClick()
            ' Double-clicking an empty value sets an expression of constant True; once a value
            ' exists, the double-click goes to the argument editor.
            If Value Is Nothing Then
                SetValue(New ExpressionOf(Of Boolean)(CronoConvert.CreateExpression(True)))
            Else
                ArgumentTypeEditor?.OnDoubleClick()
            End If
        End Sub

        Public Overrides Function Commands() As IEnumerable(Of Comando)
            ' EditCommand is removed, leaving the expression, query and clear commands.
            Return MyBase.Commands().Except({EditCommand})
        End Function

        Public Overrides Function DisplayText() As String
            ' An empty value shows no text, instead of falling through to the argument editor's
            ' text.
            If Value Is Nothing Then
                Return String.Empty
            End If
            Return MyBase.DisplayText()
        End Function
    End Class
End Namespace
