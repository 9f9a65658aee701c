' Edits a CultureInfo property only through commands: one sets the invariant culture, one sets the
' current UI culture, and Clear empties it. No dialog is shown, and double-click keeps the
' inherited behaviour. The displayed text is the culture's DisplayName, or nothing when unset.
Imports System.Globalization
Imports System.Reflection
Imports DorsaVel.Controls

Namespace Controls
    Public Class CultureInfoPropertyEditor
        Inherits PropertyEditor(Of CultureInfo)

        Private SetInvariantCommand As Comando
        Private SetUICommand As Comando

        Public Sub New(obj As Object)
            MyBase.New(obj)
            ' Each constructor builds the same two commands. The labels capture the culture names
            ' at construction, while the lambdas read the culture when run. If the UI culture
            ' changes in between, the new culture is applied under the older label.
            SetInvariantCommand = New Comando(String.Format(Common.Language.Literals.SetParameter, CultureInfo.InvariantCulture.DisplayName), Sub() SetValue(CultureInfo.InvariantCulture))
            SetUICommand = New Comando(String.Format(Common.Language.Literals.SetParameter, CultureInfo.CurrentUICulture.DisplayName), Sub() SetValue(CultureInfo.CurrentUICulture))
        End Sub

        Public Sub New(obj As Object, node As InstanceNode)
            MyBase.New(obj, node)
            SetInvariantCommand = New Comando(String.Format(Common.Language.Literals.SetParameter, CultureInfo.InvariantCulture.DisplayName), Sub() SetValue(CultureInfo.InvariantCulture))
            SetUICommand = New Comando(String.Format(Common.Language.Literals.SetParameter, CultureInfo.CurrentUICulture.DisplayName), Sub() SetValue(CultureInfo.CurrentUICulture))
        End Sub

        Public Sub New(prop As PropertyInfo, obj As Object, node As InstanceNode)
            MyBase.New(prop, obj, node)
            SetInvariantCommand = New Comando(String.Format(Common.Language.Literals.SetParameter, CultureInfo.InvariantCulture.DisplayName), Sub() SetValue(CultureInfo.InvariantCulture))
            SetUICommand = New Comando(String.Format(Common.Language.Literals.SetParameter, CultureInfo.CurrentUICulture.DisplayName), Sub() SetValue(CultureInfo.CurrentUICulture))
        End Sub

        ''' <summary>
        ''' Returning Nothing means there is no dialog, and Commands offers no Edit entry to reach
        ''' one.
        ''' </summary>
        Public Overrides Function ShowEditor(t As Type) As Object
            Return Nothing
        End Function

        Public Overrides Function Commands() As IEnumerable(Of Comando)
            Return {SetInvariantCommand, SetUICommand, ClearCommand}
        End Function

        Public Overrides Function DisplayText() As String
            Return Value?.DisplayName
        End Function

    End Class
End Namespace
