' Base for editors of simple values that can be edited in place. While in edit mode,
' GetDisplayView returns a lazily built edit view that is bound to this editor. EndEditMode then
' either copies that view's value into the property or resets the view to the stored value.
' Double-click opens the value panel through EditValue, and Edit and Clear are the commands
' offered.
Imports System.Reflection
Imports System.Windows
Imports DorsaVel.Controls

Namespace Controls
    Public MustInherit Class CommonPropertyTypesEditor(Of T)
        Inherits PropertyEditor(Of T)

        ''' <summary>The edit view, built on first use by GetEditor.</summary>
        Private _EditView As ValueEditor

        Public Sub New(obj As Object)
            MyBase.New(obj)
        End Sub

        Public Sub New(obj As Object, node As InstanceNode)
            MyBase.New(obj, node)
        End Sub

        Public Sub New(prop As PropertyInfo, obj As Object, node As InstanceNode)
            MyBase.New(prop, obj, node)
        End Sub

        ''' <summary>
        ''' Accepting writes the edit view's value through SetValue. Cancelling reloads the view
        ''' from GetValue, so the next edit starts from the stored value rather than the abandoned
        ''' input.
        ''' </summary>
        Friend Overrides Sub EndEditMode(acceptChanges As Boolean)
            If IsInEditMode Then
                If acceptChanges Then
                    SetValue(_EditView.Value)
                Else
                    _EditView.Value = GetValue()
                End If
            End If
            MyBase.EndEditMode(acceptChanges)
        End Sub

        ''' <summary>
        ''' Built once per editor from its own ResourceDictionary, so each editor gets a separate
        ''' view. DataContext is set to this editor so the view's bindings reach it, and
        ''' ApplyTemplate readies the template before the view is first shown.
        ''' </summary>
        Private Function GetEditor() As ValueEditor
            If _EditView Is Nothing Then
                Dim _resourceDict As ResourceDictionary
                _resourceDict = New ResourceDictionary() With {
                        .Source = New Uri("pack://application:,,,/DorsaVel;component/Controls/PropertyEditors/CommonPropertyTypesViews.xaml", UriKind.Absolute)
                    }
                _EditView = _resourceDict("propertyEditModeView")
                AddHandler _EditView.LostFocus, AddressOf OnEditorLostFocus
                _EditView.DataContext = Me
                _EditView.ApplyTemplate()
            End If
            Return _EditView
        End Function

        Protected Overrides Function GetDisplayView() As FrameworkElement
            If IsInEditMode Then
                Return GetEditor()
            Else
                Return MyBase.GetDisplayView()
            End If
        End Function

        Public Overrides Function AllowEditMode() As Object
            Return True
        End Function

        Public Overrides Function ShowEditor(t As Type) As Object
            Return DorsaVel.Paneles.PanelEditValue.Show(t, Value, [Property]?.Name)
        End Function

        Public Overrides Sub OnDoubleClick()
            EditValue()
        End Sub

        Public Overrides Function Commands() As IEnumerable(Of Comando)
            Return {EditCommand, ClearCommand}
        End Function
    End Class
End Namespace
