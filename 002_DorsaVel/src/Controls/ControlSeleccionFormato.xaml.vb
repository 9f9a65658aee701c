' A user control for picking a format, paired with a small class that wraps a sample value and a
' format. The Format dependency property flows one way into the FormatosConocidosViewModel, and
' the IsUpdatingFormat flag keeps that write from re-entering the callback. Choosing an item in
' the list sets the selected group's preset and then notifies the view model. Formato supplies
' each preset's display text from its sample.
Imports ValmeZo
Imports Crono.Sql

Imports System.Windows
Imports System.Windows.Controls

Namespace Controls

    Public Class ControlSeleccionFormato

        ''' <summary>
        ''' Set only while OnFormatPropertyChanged writes to the view model, so a Format change
        ''' raised during that write is skipped.
        ''' </summary>
        Private IsUpdatingFormat As Boolean

        Public Property ViewModel As FormatosConocidosViewModel

        Private Shared ReadOnly FormatInfoSiteUri As New Uri("https://msdn.microsoft.com/es-es/library/0c899ak8%28v=vs.110%29.aspx")

        Public Shared ReadOnly Property VisitCustomFormatSite As Comando = New Comando(Sub() FormatInfoSiteUri.Start())

        Public Shared ReadOnly FormatProperty As DependencyProperty = DependencyProperty.Register(NameOf(Format), GetType(IFormat), GetType(ControlSeleccionFormato), New PropertyMetadata(Nothing, AddressOf OnFormatPropertyChanged))

        Public Property Format As IFormat
            Get

                Return GetValue(FormatProperty)

            End Get
            Set(value As IFormat)

                SetValue(FormatProperty, value)

            End Set
        End Property

        Private Shared Sub OnFormatPropertyChanged(obj As DependencyObject, e As DependencyPropertyChangedEventArgs)

            ' The cast always succeeds because the property is registered only on this type.
            Dim csf As ControlSeleccionFormato = obj

            If Not csf.IsUpdatingFormat Then

                csf.IsUpdatingFormat = True

                ' Holds True when the two serializations match, and the view model is updated only
                ' when it is False. A Nothing view-model format yields Nothing, which is treated
                ' as False so the update runs.
                Dim csfIsDifferentFromFormat As Boolean? = csf.ViewModel.Format?.CronoSerialize.EsIgualA(csf.Format?.CronoSerialize)

                ' A Nothing result turns into False here, so a view model without a format always
                ' takes the new value.
                If Not csfIsDifferentFromFormat.GetValueOrDefault() Then

                    csf.ViewModel.Format = e.NewValue

                    csf.ViewModel.RaisePropertyChanged()

                End If

                csf.IsUpdatingFormat = False

            End If

        End Sub

        Public Sub New()

            ' The view model is created before InitializeComponent so that bindings declared in
            ' XAML find it already set.
            ViewModel = New FormatosConocidosViewModel(Me)

            InitializeComponent()

        End Sub

        Private Sub ListBox_SelectionChanged(sender As System.Object, e As SelectionChangedEventArgs)

            ' The preset picked in the list becomes the group's selected one, which Format returns.
            If e.AddedItems.Count > 0 Then ViewModel.GrupoSeleccionado.FormatoSeleccionado = e.AddedItems(0)
            ' The view model is notified even when AddedItems is empty, so it also sees a
            ' deselection.
            ViewModel.OnListBoxSelectionChanged()

        End Sub

    End Class

    ''' <summary>
    ''' Holds a preset format and the sample value it is shown with.
    ''' </summary>
    Public Class Formato

        Public ReadOnly Format As IFormat

        Private ReadOnly Ejemplo As Object

        Public Sub New(sample As Object, format As IFormat)

            Me.Ejemplo = sample
            Me.Format = format

        End Sub

        Public Overrides Function ToString() As String

            ' A string sample is shown as written, while any other sample, such as a number or
            ' date, is shown formatted by Format.
            If TypeOf Ejemplo Is String Then

                Return Ejemplo

            Else

                Return Format.ApplyFormatTo(Ejemplo)

            End If

        End Function

    End Class

End Namespace
