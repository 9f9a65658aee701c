' Extends the DevExpress tab item so its header draws from shared templates in one XAML resource
' dictionary. The header can also carry a DevExpress popup menu as its context menu. That menu
' reaches the header container by two paths: when HeaderContextMenu changes, and when the template
' is applied, which is the first moment that container exists.
Imports DevExpress.Xpf.Bars
Imports DevExpress.Xpf.Core

Imports System.Windows
Imports System.Windows.Controls

Namespace Controls

	Public Class CronoTabItem : Inherits DXTabItem

		Shared ReadOnly TabItemStyles As ResourceDictionary

#Region "Dependency Properties"

		Public Shared ReadOnly HeaderTextProperty As DependencyProperty = _
			DependencyProperty.Register(
				"HeaderText",
				GetType(String),
				GetType(CronoTabItem))

		Public Shared ReadOnly HeaderContextMenuProperty As DependencyProperty = _
			DependencyProperty.Register("HeaderContextMenu", _
				GetType(PopupMenu),
				GetType(CronoTabItem),
				New FrameworkPropertyMetadata(
					New PropertyChangedCallback(AddressOf HeaderContextMenuPropertyChanged)))

#End Region

#Region "Miembros privados"

		Private HeaderContainer As FrameworkElement

		Shared Sub New()
			TabItemStyles = New ResourceDictionary() With {
				.Source = New Uri("pack://application:,,,/DorsaVel;component/Themes/TabItemStyles.xaml", UriKind.Absolute)}
			HeaderTemplateProperty.OverrideMetadata(GetType(CronoTabItem), New FrameworkPropertyMetadata(TabItemStyles("DefaultHeaderTemplate")))
		End Sub

#End Region ' Private members

#Region "Propiedades"

		Public Property HeaderText As String
			Get
				Return GetValue(HeaderTextProperty)
			End Get
			Set(ByVal value As String)
				SetValue(HeaderTextProperty, value)
			End Set
		End Property

		Public Property HeaderContextMenu As PopupMenu
			Get
				Return GetValue(HeaderContextMenuProperty)
			End Get
			Set(ByVal value As PopupMenu)
				SetValue(HeaderContextMenuProperty, value)
			End Set
		End Property

#End Region ' Properties

		''' <summary>
		''' Only non-Nothing menus are pushed from here. OnApplyTemplate later pushes the current
		''' value, whatever it is, once the header container exists.
		''' </summary>
		Private Shared Sub HeaderContextMenuPropertyChanged(cti As CronoTabItem, e As DependencyPropertyChangedEventArgs)
			If e.NewValue IsNot Nothing Then
				cti.OverrideContextMenu()
			End If
		End Sub

		Public Sub New()
			MyBase.New()
			SelectedBackgroundTemplate = TabItemStyles("SelectedBackground")
			NormalBackgroundTemplate = TabItemStyles("NormalBackground")
		End Sub

#Region "Plantilla"
		Public Overrides Sub OnApplyTemplate()
			MyBase.OnApplyTemplate()

			' Precondition: the applied template holds a HeaderContainerPresenter named
			' "container" whose parent is a FrameworkElement. That parent, not the presenter, gets
			' the DataContext and the context menu, so header template bindings such as HeaderText
			' resolve against this tab item.
			Dim header As DevExpress.Xpf.Core.Native.HeaderContainerPresenter = ExtensionesDeControl.FindTemplateElement(Of DevExpress.Xpf.Core.Native.HeaderContainerPresenter)(Me, "container")

			HeaderContainer = header.Parent
			HeaderContainer.DataContext = Me

			OverrideContextMenu()
		End Sub
#End Region


		Private Sub OverrideContextMenu()
			' Guards calls made before the template is applied, when no header container exists
			' yet.
			If HeaderContainer IsNot Nothing Then
				DevExpress.Xpf.Bars.BarManager.SetDXContextMenu(HeaderContainer, HeaderContextMenu)
			End If
		End Sub

	End Class

End Namespace
