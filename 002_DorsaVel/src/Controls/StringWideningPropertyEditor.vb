' String-typed editor that edits in place. F2 swaps the display view for a ValueEditor from a XAML
' resource; Enter or losing focus writes its value back, while Escape restores it. Double-click or
' EditCommand opens an edit panel instead.
Namespace Controls
    Public Class StringWideningPropertyEditor
        Inherits PropertyEditor

        Public Sub New(obj As Object)
            MyBase.New(obj)
            MyClass.EditCommand = New Comando(Common.Language.Literals.Edit, Sub() MyClass.EditValue, Nothing)
        End Sub

        Public Sub New(obj As Object, node As InstanceNode)
            MyBase.New(obj, node)
            MyClass.EditCommand = New Comando(Common.Language.Literals.Edit, Sub() MyClass.EditValue, Nothing)
        End Sub

        Public Sub New(prop As Reflection.PropertyInfo, obj As Object, node As InstanceNode)
            MyBase.New(prop, obj, node)
            MyClass.EditCommand = New Comando(Common.Language.Literals.Edit, Sub() MyClass.EditValue, Nothing)
        End Sub

        ''' <summary>
        ''' Runs before the base clears IsInEditMode, because the guard here needs the flag still
        ''' set; cancelling copies the stored value back into the editor so the next edit starts
        ''' from it.
        ''' </summary>
        Friend Overrides Sub EndEditMode(acceptChanges As Boolean)
            If Me.IsInEditMode = True Then
                If acceptChanges Then
                    Me.SetValue(_EditView.Value)
                Else
                    _EditView.Value = Me.GetValue
                End If
            End If

            MyBase.EndEditMode(acceptChanges)
        End Sub

        Private _EditView As ValueEditor

        ''' <summary>
        ''' Built once and reused for every edit; ApplyTemplate builds its template parts before it
        ''' is first displayed.
        ''' </summary>
        Private Function GetEditor() As ValueEditor
            If _EditView Is Nothing Then
                Dim resource = New System.Windows.ResourceDictionary()
                resource.Source = New Uri("pack://application:,,,/DorsaVel;component/Controls/PropertyEditors/StringWideningPropertyTypesViews.xaml", UriKind.Absolute)

                _EditView = CType(resource("propertyEditModeView"), ValueEditor)
                AddHandler _EditView.LostFocus, AddressOf Me.OnEditorLostFocus
                _EditView.DataContext = Me

                _EditView.ApplyTemplate()
            End If

            Return _EditView
        End Function

        Protected Overrides Function GetDisplayView() As System.Windows.FrameworkElement
            If Me.IsInEditMode Then
                Return Me.GetEditor()
            Else
                Return MyBase.GetDisplayView
            End If
        End Function

        Public Overrides Function AllowEditMode() As Object
            Return True
        End Function


        ''' <summary>
        ''' Always String, whatever the value holds, so the edit panel is opened for String.
        ''' </summary>
        Public Overrides ReadOnly Property Type As Type
            Get
                Return GetType(String)
            End Get
        End Property

        Public Overrides Function ShowEditor(t As Type) As Object
            Return Wpf.Paneles.PanelEditValue.Show(t, Me.GetValue, Me.Property?.Name)
        End Function

        Public Overrides Sub OnDoubleClick()
            Me.EditValue()
        End Sub

        Public Overrides Function Commands() As IEnumerable(Of Comando)
            Return {EditCommand, ClearCommand}
        End Function

        Public Overrides Function DisplayText() As String
            Dim val = Me.GetValue
            Return val?.ToString
        End Function

        ''' <summary>
        ''' Writes only when the panel's result differs from the stored value, avoiding
        ''' notifications for an unchanged result.
        ''' </summary>
        Public Sub EditValue()
            Dim newValue = Me.ShowEditor(Me.Type)
            If Not Converters.AreEqualConverter.Singleton.Convert(newValue, Nothing, Me.GetValue, Nothing) Then
                Me.SetValue(newValue)
            End If
        End Sub

        Public Property EditCommand As Comando

    End Class
End Namespace
