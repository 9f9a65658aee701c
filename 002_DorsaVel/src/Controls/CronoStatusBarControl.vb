' Defines a WPF control that shows DevExpress bar items in three bindable lists: left items, right
' items, and sub-items of a right-side button. The control has no visual code of its own; it gets
' its look entirely from a template in a XAML resource dictionary. The shared constructor makes
' that template the type's default Template. Each instance constructor gives the control its own
' fresh lists for the template to bind to.
Imports DevExpress.Xpf.Bars
Imports System.Collections.ObjectModel
Imports System.Windows
Imports System.Windows.Controls

Namespace Controls

	Public Class CronoStatusBarControl : Inherits Control

#Region "Dependency Properties"

		Public Shared ReadOnly RightItemsProperty As DependencyProperty = _
		  DependencyProperty.Register( _
			"RightItems", _
			GetType(ObservableCollection(Of BarItem)), _
			GetType(CronoStatusBarControl), _
			New FrameworkPropertyMetadata(New ObservableCollection(Of BarItem)))

		Public Shared ReadOnly LeftItemsProperty As DependencyProperty = _
		  DependencyProperty.Register( _
			"LeftItems", _
			GetType(ObservableCollection(Of BarItem)), _
			GetType(CronoStatusBarControl), _
			New FrameworkPropertyMetadata(New ObservableCollection(Of BarItem)))

		Public Shared ReadOnly RightBallButtonSubItemsProperty As DependencyProperty = _
		  DependencyProperty.Register( _
			"RightBallButtonSubItems", _
			GetType(ObservableCollection(Of BarItem)), _
			GetType(CronoStatusBarControl), _
			New FrameworkPropertyMetadata(New ObservableCollection(Of BarItem)))

#End Region ' Dependency Properties

#Region "Properties"

		Public Shadows Property LeftItems() As ObservableCollection(Of BarItem)
			Get
				Return GetValue(LeftItemsProperty)
			End Get
			Set(ByVal value As ObservableCollection(Of BarItem))
				SetValue(LeftItemsProperty, value)
			End Set
		End Property

		Public Property RightItems() As ObservableCollection(Of BarItem)
			Get
				Return GetValue(RightItemsProperty)
			End Get
			Set(ByVal value As ObservableCollection(Of BarItem))
				SetValue(RightItemsProperty, value)
			End Set
		End Property

		Public Property RightBallButtonSubItems() As ObservableCollection(Of BarItem)
			Get
				Return GetValue(RightBallButtonSubItemsProperty)
			End Get
			Set(ByVal value As ObservableCollection(Of BarItem))
				SetValue(RightBallButtonSubItemsProperty, value)
			End Set
		End Property

#End Region ' Properties

		Public Sub New()
			' Each instance assigns fresh collections because each registered default is a single
			' collection object created once with the metadata. Relying on those defaults would
			' make every control on screen share the same left, right and sub-item lists.
			LeftItems = New ObservableCollection(Of BarItem)
			RightItems = New ObservableCollection(Of BarItem)
			RightBallButtonSubItems = New ObservableCollection(Of BarItem)
		End Sub

		' Constructor estático se encargá de asociar el estilo de la plantilla al control.
		Shared Sub New()

			' This runs once for the type, before any instance exists. The XAML is loaded a single
			' time, and its template becomes the default Template for every CronoStatusBarControl
			' that does not set one itself.
			Dim template_dictionary As New ResourceDictionary() With {
				 .Source = New Uri("pack://application:,,,/DorsaVel;component/Themes/CronoStatusBarTemplate.xaml", UriKind.Absolute)}

			' The dictionary must hold a resource keyed by this type, or the default template is
			' Nothing. The pack URI depends on the DorsaVel assembly name and the theme path.
			Control.TemplateProperty.OverrideMetadata(GetType(CronoStatusBarControl), New FrameworkPropertyMetadata(template_dictionary(GetType(CronoStatusBarControl))))

		End Sub

	End Class

End Namespace
