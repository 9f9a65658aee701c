' Specializes the SQL diagram view so that the diagram is rebuilt on every change to Project, and
' building is allowed only once a project is set. The first node is a properties node built on
' that project.
Namespace View

	Public Class InstructionDiagram
		Inherits Wpf.Controls.SqlDiagramView

		Public Shared ReadOnly ProjectProperty As DependencyProperty = DependencyProperty.Register("Project", GetType(Proyecto), GetType(InstructionDiagram), New FrameworkPropertyMetadata(AddressOf OnProjectChanged))

		Public Property Project As Proyecto
			Get
				Return GetValue(ProjectProperty)
			End Get
			Set
				SetValue(ProjectProperty, Value)
			End Set
		End Property

		Private Shared Sub OnProjectChanged(dv As Wpf.Controls.SqlDiagramView, e As DependencyPropertyChangedEventArgs)

			dv.BuildDiagram()

		End Sub

		Protected Overrides Function CanBuildDiagram() As Boolean
			' Adds the project requirement to the base checks, so a null Project blocks building
			' even when the base would allow it.
			Return MyBase.CanBuildDiagram AndAlso Project IsNot Nothing
		End Function

		Protected Overrides Function CreateFirstNode() As Wpf.DiagramNodeBase
			Return New DiagramNodeProperties(Project, SqlDiagram, Me)
		End Function

	End Class

End Namespace
