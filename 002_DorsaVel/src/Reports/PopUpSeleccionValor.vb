' Abstract base for popups where the user picks a value for one business item. The shared factory
' chooses a calendar popup for date items and a list popup for anything else. It then binds the
' popup's selected value two-way to the named property of the parent element's data context.
' Subclasses report a selection or a double click by calling the Raise methods, which fire the
' Friend events for code in the same assembly.
Imports System.Windows
Imports ValmeZo
Imports DorsaVel.Controls
Imports System.Windows.Controls.Primitives
Imports DevExpress.Xpf.Core
Imports System.Windows.Data

Namespace Reports
    Public MustInherit Class PopUpSeleccionValor
        Inherits PopupDesvinculado

        ''' <summary>
        ''' The value binds two-way by default and starts as Nothing, so a binding set without a
        ''' mode still writes the picked value back to its source.
        ''' </summary>
        Public Shared ReadOnly ValorSeleccionadoProperty As DependencyProperty = DependencyProperty.Register("ValorSeleccionado", GetType(Object), GetType(PopUpSeleccionValor), New FrameworkPropertyMetadata(Nothing, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault))

        Public Shared ReadOnly ObjetoProperty As DependencyProperty = DependencyProperty.Register("Objeto", GetType(ICommonBusinessItem), GetType(PopUpSeleccionValor))

        Public Property ValorSeleccionado As Object
            Get
                Return GetValue(ValorSeleccionadoProperty)
            End Get
            Set(ByVal value As Object)
                SetValue(ValorSeleccionadoProperty, value)
            End Set
        End Property

        Public Property Objeto As ICommonBusinessItem
            Get
                Return GetValue(ObjetoProperty)
            End Get
            Set(ByVal value As ICommonBusinessItem)
                SetValue(ObjetoProperty, value)
            End Set
        End Property

        Friend Event SeleccionadoCambiado As EventHandler
        Friend Event DobleClick As EventHandler

        Protected Friend Sub RaiseSeleccionadoCambiado()
            RaiseEvent SeleccionadoCambiado(Me, EventArgs.Empty)
        End Sub

        Protected Friend Sub RaiseDobleClick()
            RaiseEvent DobleClick(Me, EventArgs.Empty)
        End Sub

        ''' <summary>
        ''' obj must not be Nothing, because its data type is read before anything else. The binding
        ''' path valuePropertyName is resolved against the DataContext copied from parentElement,
        ''' and PropertyChanged pushes each change at once. For example, a Date item yields a
        ''' PopupCalendario whose selection writes straight into that property. The popup is
        ''' returned typed as Object.
        ''' </summary>
        Public Shared Function CreateObjectPopUp(ByVal obj As ICommonBusinessItem, parentElement As FrameworkElement, ByVal valuePropertyName As String) As Object
            Dim PUP As PopUpSeleccionValor
            If obj.GetDataType() Is GetType(Date) Then
                PUP = New PopupCalendario
            Else
                PUP = New PopupListaValores
            End If
            ' Applies the application's current theme to the new popup.
            ThemeManager.SetThemeName(PUP, ApplicationThemeHelper.ApplicationThemeName)
            PUP.SetBinding(PopUpSeleccionValor.ValorSeleccionadoProperty, New Binding(valuePropertyName) With {.Mode = BindingMode.TwoWay, .UpdateSourceTrigger = UpdateSourceTrigger.PropertyChanged})
            PUP.Objeto = obj
            PUP.ParentElement = parentElement
            PUP.DataContext = parentElement.DataContext
            Return PUP
        End Function

    End Class

End Namespace
