' Lists the project's ETL reports with a fixed chart icon and the report name, and relabels the
' edit command as Properties. Creating and editing both go through the report properties panel
' with the bound Project. Deletion removes a report only after the user confirms.
Namespace View

	Public Class ListViewEtlReports
		Inherits DorsaVel.Controls.ListViewBase(Of EtlReport)

		Public Shared ReadOnly ProjectProperty As DependencyProperty

		Shared Sub New()

			ProjectProperty = DependencyProperty.Register("Project", GetType(Proyecto), GetType(ListViewEtlReports))

			OverrideTemplate(GetType(ListViewEtlReports))

			Dim fe As New FrameworkElementFactory(GetType(DorsaVel.Controls.ImagenConTexto))
			fe.SetValue(DorsaVel.Controls.ImagenConTexto.ImageSourceProperty, Wpf.Recursos.BitmapImage("/Resources/img/16x16/document_chart.png"))
			fe.SetValue(DorsaVel.Controls.ImagenConTexto.ImageSizeProperty, 16.0)
			fe.SetValue(DorsaVel.Controls.ImagenConTexto.TextProperty, New Binding("Name"))
			Dim dt As DataTemplate = New DataTemplate()
			dt.VisualTree = fe
			ItemTemplatePropertyKey.OverrideMetadata(GetType(ListViewEtlReports), New FrameworkPropertyMetadata(dt))

		End Sub

		Public Property Project() As Proyecto
			Get
				Return GetValue(ProjectProperty)
			End Get
			Set(ByVal value As Proyecto)
				SetValue(ProjectProperty, value)
			End Set
		End Property

		Public Overrides ReadOnly Property Caption As String
			Get
				Return Nothing
			End Get
		End Property

		Public Overrides ReadOnly Property ButtonNewCaption As String
			Get
				Return Common.Language.Literals.NewReport
			End Get
		End Property

		Public Sub New()
			' EditCommand and DeleteCommand come from the base class. The edit entry is renamed
			' because it opens the report properties panel.
			Me.ItemCommands = {EditCommand, DeleteCommand}
			Me.EditCommand.Name = Common.Language.Literals.Properties
		End Sub

		Protected Overrides Function CreateNewItem() As EtlReport

			Dim rep As New EtlReport
			' A fresh EtlReport is handed to the panel, and it is returned only when Show answers
			' True. Otherwise Nothing signals that nothing was created.
			Return If(PanelReportProperties.Show(rep, Me.Project), rep, Nothing)

		End Function

		Protected Overrides Function EditItem(ByVal item As EtlReport) As EtlReport

			' The panel receives the existing report instance itself. The result of Show is
			' ignored and Nothing is returned either way.
			PanelReportProperties.Show(item, Me.Project)
			Return Nothing

		End Function

		Public Overloads Overrides Sub Delete(ByVal report As EtlReport)

			' A null report is ignored without asking the user.
			If report IsNot Nothing Then
				If UserInteraction.Question(String.Format(Common.Language.Literals.AskWantDeleteTheReportParameterBetweenQuotes, report.Name)) Then
					Items.Remove(report)
				End If
			End If

		End Sub

	End Class

End Namespace
