' Provides a WPF control whose template is taken from a XAML resource dictionary loaded once in
' the shared constructor. It exposes an EtlOptions dependency property for binding, and a command
' that clears a date editor.
Imports System.Windows
Imports System.Windows.Controls
Imports Sydadex.Sql
Imports DevExpress.Xpf.Editors

Namespace View
	Public Class EtlOptionsControl
		Inherits Control

		Public Shared ReadOnly EtlOptionsProperty As DependencyProperty =
			DependencyProperty.Register("EtlOptions", GetType(IEtlOptions), GetType(EtlOptionsControl))
		Shared Sub New()
			Dim res As ResourceDictionary = New ResourceDictionary() With {
				.Source = New Uri("pack://application:,,,/SydadexEtl;component/View/Themes/EtlOptionsControlTemplate.xaml",
					  UriKind.Absolute)
			}
			' The template is the dictionary entry keyed by this control's type.
			Control.TemplateProperty.OverrideMetadata(GetType(EtlOptionsControl), New FrameworkPropertyMetadata(res(GetType(EtlOptionsControl))))
		End Sub

		Public Property EtlOptions As IEtlOptions
			Set(ByVal value As IEtlOptions)
				Me.SetValue(EtlOptionsProperty, value)
			End Set
			Get
				Return DirectCast(Me.GetValue(EtlOptionsProperty), IEtlOptions)
			End Get
		End Property

		''' <summary>
		''' The command parameter must be the TextEdit to clear; it receives a null EditValue.
		''' </summary>
		Public ReadOnly Property ClearDateCommand As New DorsaVel.Comando(AddressOf ClearDate)

		Private Sub ClearDate(textBox As TextEdit)
			textBox.EditValue = Nothing
		End Sub
	End Class
End Namespace
