' Shows a query's diagram in an InstructionDiagram named Diagram inside a XAML template. A change
' to either Query or Project, and applying the template, all call UpdateQueryView. That method
' acts only once both the template part and a query exist.
Namespace View

	Public Class QueryDiagram
		Inherits Control

		Public Shared ReadOnly ProjectProperty As DependencyProperty = DependencyProperty.Register("Project", GetType(Proyecto), GetType(QueryDiagram), New FrameworkPropertyMetadata(AddressOf OnQueryChanged))
		Public Shared ReadOnly QueryProperty As DependencyProperty = DependencyProperty.Register("Query", GetType(ISydadexConsulta), GetType(QueryDiagram), New FrameworkPropertyMetadata(AddressOf OnQueryChanged))

		Private _Diagram As Etl.View.InstructionDiagram

		Shared Sub New()

			Dim rs = New ResourceDictionary() With {
				.Source = New Uri("pack://application:,,,/SydadexEtl;component/View/Themes/DiagramTemplates.xaml", UriKind.Absolute)
			}

			TemplateProperty.OverrideMetadata(GetType(QueryDiagram), New FrameworkPropertyMetadata(rs(GetType(QueryDiagram))))

		End Sub

		Public Property Project() As Proyecto
			Get
				Return GetValue(ProjectProperty)
			End Get
			Set(ByVal value As Proyecto)
				SetValue(ProjectProperty, value)
			End Set
		End Property

		Public Property Query() As ISydadexConsulta
			Get
				Return GetValue(QueryProperty)
			End Get
			Set(ByVal value As ISydadexConsulta)
				SetValue(QueryProperty, value)
			End Set
		End Property

		Private Shared Sub OnQueryChanged(qd As QueryDiagram, e As DependencyPropertyChangedEventArgs)

			qd.UpdateQueryView()

		End Sub

		Public Overrides Sub OnApplyTemplate()
			MyBase.OnApplyTemplate()

			' If the template has no element named Diagram, _Diagram stays Nothing and updates are
			' skipped.
			_Diagram = Template.FindName("Diagram", Me)

			UpdateQueryView()

		End Sub

		Private Sub UpdateQueryView()

			' A null query leaves the current diagram untouched rather than clearing it.
			If _Diagram IsNot Nothing AndAlso Query IsNot Nothing Then
				' Project changes only trigger this method; the diagram comes from Query alone. It
				' is obtained by calling Diagram through [Try], with Nothing passed as the second
				' argument.
				_Diagram.SqlDiagram = [Try](Function() Query.Diagram(), Nothing)

			End If

		End Sub

	End Class

End Namespace
