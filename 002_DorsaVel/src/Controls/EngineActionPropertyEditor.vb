' Edits an EngineAction property by creating a new action, not by editing one in place. The New
' command asks for a job type and stores a fresh instance of it, and Clear removes it. New is
' enabled only while the property is empty, and every value change re-evaluates that. The shown
' text is the name of the stored action's runtime type.
Imports System.Reflection
Imports ValmeZo
Imports Crono.Sql
Imports DorsaVel.Controls
Imports DorsaVel.Paneles

Namespace Controls
    Public Class EngineActionPropertyEditor
        Inherits PropertyEditor(Of EngineAction)

        Private NewCommand As Comando

        Public Sub New(obj As Object)
            MyBase.New(obj)
            ' The can-execute check calls GetValue on each evaluation, so New stays disabled until
            ' Clear empties the property.
            NewCommand = New Comando(Common.Language.Literals._New, AddressOf NewAction, Function() GetValue() Is Nothing)
        End Sub

        Public Sub New(obj As Object, node As InstanceNode)
            MyBase.New(obj, node)
            NewCommand = New Comando(Common.Language.Literals._New, AddressOf NewAction, Function() GetValue() Is Nothing)
        End Sub

        Public Sub New(prop As PropertyInfo, obj As Object, node As InstanceNode)
            MyBase.New(prop, obj, node)
            NewCommand = New Comando(Common.Language.Literals._New, AddressOf NewAction, Function() GetValue() Is Nothing)
        End Sub

        Public Overrides Function ShowEditor(t As Type) As Object
            Return Paneles.PanelEditValue.Show(t, Value, [Property]?.Name)
        End Function

        Private Sub NewAction()
            Dim selected As Type = PanelNewJob.SelectJobType()
            If selected IsNot Nothing Then
                SetValue(selected.InvokeConstructor)
            End If
        End Sub

        Public Overrides Function Commands() As IEnumerable(Of Comando)
            Return {NewCommand, ClearCommand}
        End Function

        ''' <summary>
        ''' Without this CanExecuteChanged call, the New command's enabled state would not follow a
        ''' Clear or a newly set value.
        ''' </summary>
        Protected Overrides Sub RaiseValueChanged()
            MyBase.RaiseValueChanged()
            NewCommand.RaiseCanExecuteChanged()
        End Sub

        ''' <summary>
        ''' The inherited double-click is replaced with nothing, so double-click changes no value
        ''' here.
        ''' </summary>
        Public Overrides Sub OnDoubleClick()
        End Sub

        Public Overrides Function DisplayText() As String
            Dim o = GetValue()
            If o Is Nothing Then Return Nothing
            Return o.GetType.SDLOrName
        End Function

    End Class
End Namespace
