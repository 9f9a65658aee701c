' Shows an ETL report's rows as a DevExpress Gantt control, using a control template loaded from a
' XAML resource. Changing EtlReport or DataTable marks the control dirty and calls BuildChart,
' which waits for PART_GanttControl from the template. CheckBuildProperties validates the mapped
' columns and rejects rows without dates; on success, BuildChart maps the view's name, date, key
' and parent fields and binds the table. After each build, a render-priority dispatcher callback
' fits and scrolls the timeline. An optional error column drives a row-appearance handler that
' paints text red; Loaded and report changes attach it, Unloaded detaches it, and
' IsViewSubscribedToEvents tracks its state.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls.Primitives
Imports System.Windows.Media
Imports System.Windows.Threading
Imports ValmeZo
Imports ValmeZo.Language
Imports Sydadex.Sql
Imports DorsaVel
Imports DevExpress.Mvvm
Imports DevExpress.Xpf.Core.ConditionalFormatting
Imports DevExpress.Xpf.Gantt
Imports DevExpress.Xpf.Gantt.Native
Imports DevExpress.Xpf.Grid

Namespace View
Public Class EtlReportGanttControl
    Inherits System.Windows.Controls.Control

    Shared Sub New()
        Dim dic = New ResourceDictionary With {
            .Source = New Uri("pack://application:,,,/SydadexEtl;component/View/Themes/EtlReportGanttControlTemplate.xaml", UriKind.Absolute)
        }

        ' The template resource must be keyed by this type and contain a GanttControl named
        ' PART_GanttControl.
        TemplateProperty.OverrideMetadata(
            GetType(EtlReportGanttControl),
            New FrameworkPropertyMetadata(dic(GetType(EtlReportGanttControl))))
    End Sub

    Public Shared ReadOnly EtlReportProperty As _
        DependencyProperty = DependencyProperty.Register("EtlReport", GetType(EtlReport), GetType(EtlReportGanttControl), New FrameworkPropertyMetadata(AddressOf OnEtlReportPropertyChanged))
    Public Property EtlReport As EtlReport
        Get
            Return GetValue(EtlReportProperty)
        End Get
        Set(value As EtlReport)
            SetValue(EtlReportProperty, value)
        End Set
    End Property
    ''' <summary>
    ''' A report change also tries to subscribe, because the need for the row-colouring handler
    ''' depends on the new report's ErrorColumn.
    ''' </summary>
    Private Shared Sub OnEtlReportPropertyChanged(erc As EtlReportGanttControl, e As DependencyPropertyChangedEventArgs)
        erc.NeedToUpdate = True
        erc.SubscribeViewEvents()
        erc.BuildChart()
    End Sub

    Public Shared ReadOnly DataTableProperty As _
        DependencyProperty = DependencyProperty.Register("DataTable", GetType(DataTable), GetType(EtlReportGanttControl), New FrameworkPropertyMetadata(AddressOf OnDataTablePropertyChanged))
    Public Property DataTable As DataTable
        Get
            Return GetValue(DataTableProperty)
        End Get
        Set(value As DataTable)
            SetValue(DataTableProperty, value)
        End Set
    End Property
    ''' <summary>
    ''' A table change does not touch the subscription, since the error column comes from the report
    ''' options, not from the table.
    ''' </summary>
    Private Shared Sub OnDataTablePropertyChanged(erc As EtlReportGanttControl, e As DependencyPropertyChangedEventArgs)
        erc.NeedToUpdate = True
        erc.BuildChart()
    End Sub

    Public Shared ReadOnly ShowErrorProperty As _
        DependencyProperty = DependencyProperty.Register("ShowError", GetType(Boolean), GetType(EtlReportGanttControl))
    Public Property ShowError As Boolean
        Get
            Return GetValue(ShowErrorProperty)
        End Get
        Set(value As Boolean)
            SetValue(ShowErrorProperty, value)
        End Set
    End Property

    Private Shared ReadOnly ErrorMessagePropertyKey As DependencyPropertyKey =
        DependencyProperty.RegisterReadOnly("ErrorMessage", GetType(String), GetType(EtlReportGanttControl), New FrameworkPropertyMetadata(Nothing))
    Public Shared ReadOnly ErrorMessageProperty As DependencyProperty = ErrorMessagePropertyKey.DependencyProperty
    Public Property ErrorMessage As String
        Get
            Return GetValue(ErrorMessageProperty)
        End Get
        Private Set(value As String)
            SetValue(ErrorMessagePropertyKey, value)
        End Set
    End Property

    ''' <summary>
    ''' Cleared after every build attempt, including failed ones, so a failure is retried only after
    ''' another property change.
    ''' </summary>
    Private NeedToUpdate As Boolean

    Private Gantt As GanttControl

    Public Overrides Sub OnApplyTemplate()
        MyBase.OnApplyTemplate()
        ' The view exists only once the template is applied, so a report set earlier could not
        ' subscribe until now.
        Gantt = ExtensionesDeControl.FindTemplateElement(Of GanttControl)(Me, "PART_GanttControl")
        SubscribeViewEvents()
        BuildChart()
    End Sub

    ''' <summary>
    ''' Rebuilds only when dirty and the Gantt part exists. It validates, unbinds, and then maps the
    ''' fields and rebinds inside a BeginInit/EndInit batch.
    ''' </summary>
    Public Sub BuildChart()
        If NeedToUpdate AndAlso Gantt IsNot Nothing Then
            CheckBuildProperties()

            Try
                Gantt.BeginInit()
                ' Unbinding happens before the error check, so a report that fails validation
                ' shows an empty Gantt.
                Gantt.ItemsSource = Nothing

                If ErrorMessage.IsNullOrEmpty Then
                    ' IdColumn and ParentIdColumn may be empty, because validation checks them
                    ' only when they are given; the key and parent mappings then receive those
                    ' empty values.
                    With Gantt.View
                        .NameMapping = GanttOptions.NameColumn
                        .StartDateMapping = GanttOptions.StartDateColumn
                        .FinishDateMapping = GanttOptions.EndDateColumn
                        .KeyFieldName = GanttOptions.IdColumn
                        .ParentFieldName = GanttOptions.ParentIdColumn
                    End With

                    Gantt.ItemsSource = DataTable
                End If
            Catch ex As Exception
                ex.ExcepcionSilenciosa
                ErrorMessage = ex.Message
            Finally
                ' EndInit is in Finally so the batch always closes. The render callback is queued
                ' even after an error, and OnGanttRendered checks ErrorMessage itself.
                Gantt.EndInit()
                ' Espera a que el gráfico se renderice para hacer los ajustes para visualizar el gráfico
                Dispatcher.BeginInvoke(Sub() Me.OnGanttRendered(), DispatcherPriority.Render)
            End Try

            NeedToUpdate = False
        End If
    End Sub

    ''' <summary>
    ''' Runs at Render priority after the rebuilt view has been laid out. It fits the data to the
    ''' width, shifts the horizontal scroll 90 pixels, and lowers ZoomRange.Start to the current
    ''' zoom if fitting went below it. Example: with Start at one hour and a fitted zoom of thirty
    ''' minutes, the range becomes thirty minutes to the unchanged End.
    ''' </summary>
    Private Sub OnGanttRendered()
        If ErrorMessage.IsNullOrEmpty Then
            With Gantt.View
                .FitDataToWidth(100)
                IncreaseHorizontallScroll(90)
                If .Zoom < .ZoomRange.Start Then
                    .ZoomRange = New TimeSpanRange(.Zoom, .ZoomRange.End)
                End If
            End With
        End If
    End Sub

    ''' <summary>
    ''' Takes the first ScrollBar inside the first GanttScrollBarContainer in the view's visual
    ''' tree; First throws if either is absent. WPF coerces Value into the Minimum to Maximum range,
    ''' so overshooting stops at the end.
    ''' </summary>
    Private Sub IncreaseHorizontallScroll(pixels As Double)
        Dim scrollBar = Gantt.View _
            .VisualTreeDescendants(Of GanttScrollBarContainer).First _
            .VisualTreeDescendants(Of ScrollBar).First
        scrollBar.Value += pixels
    End Sub

    ''' <summary>
    ''' This public, unchecked cast is valid only when the current options are GanttEtlOptions. It
    ''' throws if EtlReport is Nothing or holds another options type.
    ''' </summary>
    Public Function GanttOptions() As GanttEtlOptions
        Return DirectCast(EtlReport.VisualizationOptions, GanttEtlOptions)
    End Function

    ''' <summary>
    ''' The checks stop at the first failure. Options, their type and the table come first; then the
    ''' name, start and end columns are required and must exist. Id, parent and error columns are
    ''' optional but must exist when named. Null dates are checked last. Nothing is stored on
    ''' success, clearing an earlier error.
    ''' </summary>
    Private Sub CheckBuildProperties()
        Dim serror As String = Nothing
        If EtlReport?.VisualizationOptions Is Nothing Then
            serror = Literals.TheReportVisualizationOptionsHasNotBeenSpecified
        ElseIf TypeOf EtlReport.VisualizationOptions IsNot GanttEtlOptions Then
            serror = String.Format(Literals.ReportOptionsOfTypeParameterBetweenQuotesWasExpectedButGotOptionsOfTypeParameterBetweenQuotes, "GanttEtlOptions", DirectCast(EtlReport.VisualizationOptions, Object).GetType.Name)
        ElseIf DataTable Is Nothing Then
            serror = Literals.ThereIsNotEnoughDataToRepresentAChart
        Else
            Dim gro = DirectCast(EtlReport.VisualizationOptions, GanttEtlOptions)
            If gro.NameColumn.IsNullOrEmpty Then
                serror = String.Format(Literals.YouMustSpecifyTheParameterColumnForTheChart, Literals.Name.ToLowerInvariant)
            ElseIf Not DataTable.ContainsColumn(gro.NameColumn) Then
                serror = String.Format(Literals.TheColumnParameterIsNotFoundTheQuery, gro.NameColumn)
            ElseIf gro.StartDateColumn.IsNullOrEmpty Then
                serror = String.Format(Literals.YouMustSpecifyTheParameterColumnForTheChart, Literals.StartDate.ToLowerInvariant)
            ElseIf Not DataTable.ContainsColumn(gro.StartDateColumn) Then
                serror = String.Format(Literals.TheColumnParameterIsNotFoundTheQuery, gro.StartDateColumn)
            ElseIf gro.EndDateColumn.IsNullOrEmpty Then
                serror = String.Format(Literals.YouMustSpecifyTheParameterColumnForTheChart, Literals.EndDate.ToLowerInvariant)
            ElseIf Not DataTable.ContainsColumn(gro.EndDateColumn) Then
                serror = String.Format(Literals.TheColumnParameterIsNotFoundTheQuery, gro.EndDateColumn)
            ElseIf gro.IdColumn.IsNotNullOrEmpty AndAlso Not DataTable.ContainsColumn(gro.IdColumn) Then
                serror = String.Format(Literals.TheColumnParameterIsNotFoundTheQuery, gro.IdColumn)
            ElseIf gro.ParentIdColumn.IsNotNullOrEmpty AndAlso Not DataTable.ContainsColumn(gro.ParentIdColumn) Then
                serror = String.Format(Literals.TheColumnParameterIsNotFoundTheQuery, gro.ParentIdColumn)
            ElseIf gro.ErrorColumn.IsNotNullOrEmpty AndAlso Not DataTable.ContainsColumn(gro.ErrorColumn) Then
                serror = String.Format(Literals.TheColumnParameterIsNotFoundTheQuery, gro.ErrorColumn)
            ElseIf ExistsNullDates() Then
                serror = Literals.CannotDisplayTheResultBecauseSomeRecordWasFoundWithoutADate
            End If
        End If
        ErrorMessage = serror
    End Sub

    ''' <summary>
    ''' Returns True at the first row with a null start or end date. An empty table returns False
    ''' and passes validation.
    ''' </summary>
    Private Function ExistsNullDates() As Boolean
        For Each r As DataRow In DataTable.Rows
            If r.IsNull(GanttOptions.StartDateColumn) OrElse r.IsNull(GanttOptions.EndDateColumn) Then
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Answers only the Foreground request, with red, for rows whose source DataRowView has a
    ''' non-null value in ErrorColumn. Other properties and other rows keep their default
    ''' appearance.
    ''' </summary>
    Private Sub OnCustomRowAppearance(sender As Object, e As CustomRowAppearanceEventArgs)
        ' The error column is checked again here because the handler stays attached when a later
        ' report has no error column. The source row is obtained from the control for the RowHandle.
        If DataTable IsNot Nothing AndAlso e.Property.Name = "Foreground" AndAlso GanttOptions.ErrorColumn.IsNotNullOrEmpty AndAlso TypeOf Gantt.GetRow(e.RowHandle) Is DataRowView AndAlso Not DirectCast(Gantt.GetRow(e.RowHandle), DataRowView).Row.IsNull(GanttOptions.ErrorColumn) Then
            e.Result = Brushes.Red
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Prevents a second AddHandler, which would run the handler twice per row, and makes
    ''' RemoveHandler run only after a matching AddHandler.
    ''' </summary>
    Private IsViewSubscribedToEvents As Boolean
    ''' <summary>
    ''' Subscribes only when the view exists and the current options are GanttEtlOptions with a
    ''' named ErrorColumn. TryCast yields Nothing for other option types, and VB treats the
    ''' resulting Nothing Boolean? in the If as False.
    ''' </summary>
    Private Sub SubscribeViewEvents()
        If Not IsViewSubscribedToEvents AndAlso Gantt?.View IsNot Nothing Then
            If TryCast(EtlReport?.VisualizationOptions, GanttEtlOptions)?.ErrorColumn.IsNotNullOrEmpty Then
                AddHandler Gantt.View.CustomRowAppearance, AddressOf OnCustomRowAppearance
                IsViewSubscribedToEvents = True
            End If
        End If
    End Sub
    Private Sub UnsubscribeViewEvents()
        If IsViewSubscribedToEvents Then
            RemoveHandler Gantt.View.CustomRowAppearance, AddressOf OnCustomRowAppearance
            IsViewSubscribedToEvents = False
        End If
    End Sub
    ''' <summary>
    ''' Loaded fires again each time the control re-enters the tree, so the handler unhooked on
    ''' Unloaded is reattached.
    ''' </summary>
    Private Sub OnLoaded() Handles MyBase.Loaded
        SubscribeViewEvents()
    End Sub
    Private Sub OnUnoaded() Handles MyBase.Unloaded
        UnsubscribeViewEvents()
    End Sub
End Class
End Namespace
