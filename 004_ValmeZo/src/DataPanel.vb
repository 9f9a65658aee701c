Imports Sydadex.Sql

''' <summary>
''' A dashboard panel: it owns a Query and the DataTable its last run produced, keeps the rows the
''' user selected, and holds display settings for tables, pivots, charts, gauges, maps and
''' schedulers. Estado derives the panel's state from UltimoLog and the current SQL, and TextoError
''' and TextoAdvertencia explain why the data cannot be shown. SydadexSql combines the query with
''' report filters, predicates from sibling panels and their selections. ExcuteAsync runs that SQL
''' and stores the result through the DataTable setter.
''' </summary>
Public Class DataPanel
    Implements IPanel

    Public Shared DefaultGaugeType As Type

    Public Property Guid As String Implements IPanel.Guid
    ''' <summary>
    ''' Replaces Guid with a new value from Maths.CreateGuid(8). The parameterless constructor calls
    ''' this, so each new instance gets its own Guid, and CopyPanelProperties skips Guid so a copied
    ''' panel keeps its own.
    ''' </summary>
    Friend Sub RefreshGuid()
        Guid = Maths.CreateGuid(8)
    End Sub

    ''' <summary>
    ''' Attaches the panel to a sheet and marks it initialised. Until _IsInitialized is True,
    ''' CallParentExecute, CallParentForceExecute and CambiarOrdenSiDebe do nothing and the
    ''' DataTable setter skips ExecutePending, so a panel built with the parameterless constructor
    ''' stays inert until this runs.
    ''' </summary>
    Friend Sub Initialize(sheet As Sheet, catalog As ICommonCatalog)
        Me.Sheet = sheet
        _IsInitialized = True
    End Sub

    ''' <summary>
    ''' Last state returned by Estado. It is kept so the getter raises EstadoCambiado only when the
    ''' newly computed state differs from this one.
    ''' </summary>
    Private _Estado As PanelState

    ''' <summary>
    ''' Read through Dashboard, which is Sheet?.Dashboard, so it needs a sheet with a dashboard;
    ''' with no sheet, Dashboard is Nothing and reading Catalogo throws NullReferenceException.
    ''' </summary>
    Public ReadOnly Property Catalogo As ICommonCatalog
        Get
            Return Dashboard.Catalogo
        End Get
    End Property

    ''' <summary>
    ''' Raised from inside the Estado getter rather than from a setter. Handlers therefore fire only
    ''' when some code reads Estado (directly, or through TieneQueEjecutarse, TextoErrorVelocimetro,
    ''' TextoErrorRange, DataTablePivotado or PanelDebug) and the state has moved.
    ''' </summary>
    Public Event EstadoCambiado(sender As Object, e As EventArgs)

    ''' <summary>
    ''' The checks run in a fixed order. A query with no columns gives Undefined, and columns being
    ''' edited give Pending. A live log whose SQL matches gives Executing, Updated or
    ''' UpdatedWithErrors. Otherwise the result is PendingSelection when an upstream panel blocks,
    ''' else Pending. For example, a panel whose last run raised an exception and whose SQL hasn't
    ''' changed reports UpdatedWithErrors until ReejecutarConsulta marks the log expired.
    ''' </summary>
    Public ReadOnly Property Estado As PanelState
        Get
            Dim l = UltimoLog
            Dim estadoAuxiliar As PanelState

            If Not ConsultaBienDefinida Then
                estadoAuxiliar = PanelState.Undefined
            ElseIf Consulta.Columns.IsCollectionBeingModified Then
                ' Returns at once, so _Estado is left untouched and EstadoCambiado is not raised
                ' for this case. The first read after editing ends compares against the older
                ' cached value.
                Return PanelState.Pending
            Else
                ' The log only counts while it is not expired and while the catalog judges its SQL
                ' equivalent to the current SydadexSql. Any change that alters the SQL (query
                ' columns, parameters, other panels' filters or selections) therefore turns the
                ' panel back to Pending without touching the log.
                If l IsNot Nothing AndAlso Not l.Expired AndAlso Catalogo.AreEquivalent(SydadexSql, l.SydadexSql) Then
                    If l.Ejecutando Then
                        estadoAuxiliar = PanelState.Executing
                    ElseIf l.Exception Is Nothing Then
                        estadoAuxiliar = PanelState.Updated
                    Else
                        estadoAuxiliar = PanelState.UpdatedWithErrors
                    End If
                ElseIf IsPendingForPreviousSelection() Then
                    estadoAuxiliar = PanelState.PendingSelection
                Else
                    estadoAuxiliar = PanelState.Pending
                End If
            End If

            ' _Estado is assigned before the event is raised. A handler that reads Estado again
            ' computes the same value, finds no difference and does not raise the event a second
            ' time.
            If _Estado <> estadoAuxiliar Then
                _Estado = estadoAuxiliar
                RaiseEvent EstadoCambiado(Me, EventArgs.Empty)
            End If
            Return _Estado
        End Get
    End Property

    ''' <summary>
    ''' Only exceptions of types other than SydadexException are reported here. A SydadexException
    ''' shows up in TextoAdvertencia instead, so one failure never appears in both texts.
    ''' </summary>
    Public ReadOnly Property TextoError As String
        Get
            If UltimoLog IsNot Nothing AndAlso UltimoLog.Exception IsNot Nothing AndAlso Not TypeOf (UltimoLog.Exception) Is SydadexException Then
                Return UltimoLog.Exception.Message
            Else
                Return Nothing
            End If
        End Get
    End Property

    ''' <summary>
    ''' The first matching branch wins, so order matters. A SydadexException from the last run hides
    ''' every check below, and tables skip the non-numeric test. That test runs before the chart,
    ''' gauge, map, date selector and scheduler checks. It inspects the raw DataTable, while the
    ''' chart and map checks receive DataTableActivo, which is the pivoted table when the type calls
    ''' for it.
    ''' </summary>
    Public ReadOnly Property TextoAdvertencia As String
        Get
            If UltimoLog IsNot Nothing AndAlso TypeOf (UltimoLog.Exception) Is SydadexException Then
                Return UltimoLog.Exception.Message
            ElseIf Type.EsTabla Then
                Return TablesVerifications(Consulta.Columns, Type)
            ElseIf Consulta.Columns.IndicadoresNoNumericos(DataTable).Count > 0 Then
                Return Language.Literals.ThisViewCannotBeRepresentedBecauseIndicatorReturnsNonNumericalData
            ElseIf Type.EsGrafico Then
                Return ComprobacionesGraficos(Consulta.Columns, DataTableActivo, Type)
            ElseIf Type.EsVelocimetro Then
                Return TextoErrorVelocimetro()
            ElseIf Type.EsMapa Then
                Return ComprobacionesMapas(Consulta.Columns, DataTableActivo, Type)
            ElseIf Type = PanelType.DateSelector Then
                Return TextoErrorRange()
            ElseIf Type = PanelType.Scheduler Then
                Return ComprobacionesDeSchedule(Consulta.Columns)
            Else
                Return Nothing
            End If
        End Get
    End Property

    ''' <summary>
    ''' Returns the first message that applies, or Nothing. Funnels accept at most one useful
    ''' dimension and need an indicator. Other charts need at least one dimension and one indicator;
    ''' stock charts need exactly one dimension with three or four indicators, and scatter charts
    ''' two or three indicators. The row limits apply to every type, funnels included: more than
    ''' 1000 rows rejects bar and pie, and more than 10000 rejects any chart.
    ''' </summary>
    Public Shared Function ComprobacionesGraficos(columnas As QueryColumnCollection, dt As DataTable, pType As PanelType) As String

        Dim indicadores = columnas.IndicadoresUtiles()
        Dim dimensiones = columnas.DimensionesUtiles()

        If pType = PanelType.Funnel Then
            If dimensiones.Count > 1 Then
                Return Language.Literals.TheFunnelChartOnlySupportsOneDimensionAsMaximum
            ElseIf indicadores.Count = 0 Then
                Return Language.Literals.ThereIsNotEnoughDataToRepresentAChart
            End If
        Else

            If dimensiones.Count = 0 Or indicadores.Count = 0 Then
                Return Language.Literals.ThereIsNotEnoughDataToRepresentAChart
            End If

            ' Runs before the general argument-count rule, so a stock chart is judged here first.
            ' A stock chart with one dimension and three indicators passes here, and the next rule
            ' only limits indicators when there is more than one dimension, so it passes that too.
            If pType.EsDeStock AndAlso (Not {3, 4}.Contains(indicadores.Count) Or dimensiones.Count <> 1) Then
                Return Language.Literals.StockChartsNeedOneDimensionAndThreeOrFourIndicators
            End If

            ' AndAlso binds tighter than OrElse, so this reads dimensions > 2 OrElse (indicators >
            ' 1 AndAlso dimensions > 1). Two dimensions with one indicator pass, two dimensions
            ' with two indicators are rejected, and one dimension with five indicators passes.
            If dimensiones.Count > 2 OrElse indicadores.Count > 1 AndAlso dimensiones.Count > 1 Then
                Return Language.Literals.ThereAreTooManyArgumentsToRepresentTheChart
            End If

            ' Checked after the argument-count rule, so a scatter chart with two dimensions and
            ' two indicators has already received the too-many-arguments message and never reaches
            ' these limits.
            If pType.EsDeDispersion Then
                If indicadores.Count < 2 Then
                    Return Language.Literals.ScatterChartsNeedAtLeastTwoIndicatorsInOrderToShowTheXAxisAndYAxis
                ElseIf indicadores.Count > 3 Then
                    Return Language.Literals.ScatterChartsAtMostAllowThreeIndicatorsInOrderToShowTheXAxysYAxisAndThickness
                End If
            End If
        End If


        ' Worked case: 1500 rows return the thousand-records message when the SuperType is Bar or
        ' Pie. For any other SuperType, 1500 rows pass both limits, while 12000 rows fail the
        ' ten-thousand rule.
        If pType.SuperType = PanelSuperType.Bar OrElse pType.SuperType = PanelSuperType.Pie Then
            If dt.Rows.Count > 1000 Then
                Return Language.Literals.CannotRepresentBarOrPieChartsWithMoreThanThousandRecords
            End If
        End If

        If dt.Rows.Count > 10000 Then
            Return Language.Literals.CannotRepresentAnyKindOfChartWithMoreThanTenThousandRecords
        End If

        Return Nothing

    End Function

    ''' <summary>
    ''' Precedence makes this Estado &lt;&gt; Updated OrElse (NumIndicadores &gt;= 1 AndAlso one
    ''' row), so no message is given while the panel is not Updated. Once it is Updated, the gauge
    ''' needs at least one indicator and exactly one row; two rows or zero indicators produce the
    ''' message. Reading Estado here may raise EstadoCambiado.
    ''' </summary>
    Private Function TextoErrorVelocimetro() As String
        If Me.Estado <> PanelState.Updated OrElse NumIndicadores >= 1 AndAlso DataTable.Rows.Count = 1 Then
            Return Nothing
        Else
            Return Language.Literals.TheGaugeCanOnlyBeRepresentedWhenThereIsOnlyOneValue
        End If
    End Function

    ''' <summary>
    ''' Only pivot tables have rules here, and they count every dimension and indicator of the query
    ''' rather than the useful subsets the chart and map checks use. For example, three dimensions
    ''' return the two-dimensions message, two dimensions with two indicators return the
    ''' one-indicator message, and one dimension with no indicator asks for an indicator.
    ''' </summary>
    Public Shared Function TablesVerifications(columnas As QueryColumnCollection, pType As PanelType) As String

        Dim dimensiones = columnas.Dimensiones

        If pType = PanelType.PivotTable Then
            If dimensiones.Count > 2 Then
                Return Language.Literals.ThePivotTableAsMaximumAllowsTwoDimensions
            ElseIf dimensiones.Count = 2 AndAlso columnas.Indicadores.Count > 1 Then
                Return Language.Literals.ThePivotTableOnlyAllowsOneIndicatorWheItIsShownWithTwoDimensions
            ElseIf columnas.Indicadores.Count = 0 Then
                Return Language.Literals.ThePivotTableNeedsAnIndicator
            End If
        End If

        Return Nothing

    End Function

    ''' <summary>
    ''' Validates maps and tree maps in this order: a circular map with more than two dimensions,
    ''' then any type but TreeMap without a geographic dimension, then the type-specific rules, then
    ''' the coordinate list of the first geographic dimension and a 2000-row limit. Messages about
    ''' catalog settings are formatted with the alias of the geographic dimension concerned.
    ''' </summary>
    Public Shared Function ComprobacionesMapas(columnas As QueryColumnCollection, dt As DataTable, pType As PanelType) As String

        Dim indicadores = columnas.IndicadoresUtiles()
        Dim dimGeograficas = columnas.DimensionesGeograficas()
        Dim dimensiones = columnas.DimensionesUtiles()

        If pType = PanelType.MapCircular AndAlso dimensiones.Count > 2 Then
            Return Language.Literals.ThisMapAtMostAcceptsTwoDimensions
        ElseIf pType <> PanelType.TreeMap AndAlso dimGeograficas.Count = 0 Then
            Return Language.Literals.MapsRequireOneGeographicDimension
        Else
            ' Reached either for TreeMap or for a type with at least one geographic dimension, so
            ' dimGeograficas.First below has an element whenever the type is not TreeMap.
            If pType = PanelType.MapCircular Then
                If indicadores.Count = 0 Then
                    Return Language.Literals.PieChartsMapsNeedAtLeastOneIndicator
                ElseIf indicadores.Count > 1 AndAlso dimensiones.Count = 2 Then
                    Return Language.Literals.WhenTwoDimensionsPieChartMapsOnlySupportsOneIndicator
                ElseIf dimGeograficas.First.SydadexExpression.BusinessItem.GeographyLatitudeField Is Nothing Then
                    Return String.Format(Language.Literals.TheLatitudeFieldHasForParameterHasNotBeenSpecifiedInTheCatalog, dimGeograficas.First.Alias)
                ElseIf dimGeograficas.First.SydadexExpression.BusinessItem.GeographyLongitudeField Is Nothing Then
                    Return String.Format(Language.Literals.TheLengthFieldForPArameterHasNotBeenSpecifiedInTheCatalog, dimGeograficas.First.Alias)
                End If
            ElseIf pType = PanelType.MapColorized Then
                ' Requires exactly one geographic dimension and one indicator. The Single calls
                ' below rely on this check having already returned for any other count.
                If dimGeograficas.Count <> 1 Or indicadores.Count <> 1 Then
                    Return Language.Literals.ThisChartCanOnlyBeConstructedFromAGrographicalDimensionAndAnIndicator
                ElseIf dimGeograficas.Single.RutaDeMapa.IsNullOrEmpty Then
                    Return String.Format(Language.Literals.TheMapPathForTheDimensionParameterHasNotBeenSpecifiedInTheCatalog, dimGeograficas.Single.Alias)
                ElseIf dimGeograficas.Single.AttributoDeMapa.IsNullOrEmpty Then
                    Return String.Format(Language.Literals.TheAttributeToLinkParameterWithTheMapHasNotBeenSpecifiedInTheCatalog, dimGeograficas.Single.Alias)

                ElseIf dimGeograficas.Single.SydadexExpression.BusinessItem.GeographyIdFieldLinkToMapAttribute Is Nothing Then
                    Return String.Format(Language.Literals.TheIdFieldToLinkParameterWithMapHasNotBeenSpecifiedInTheCatalog, dimGeograficas.Single.Alias)
                End If
            ElseIf pType = PanelType.TreeMap Then
                ' Tree maps skip the geographic requirement but need at least one dimension and
                ' exactly one indicator; for example, one dimension with two indicators returns
                ' the one-indicator message.
                If dimensiones.Count = 0 Then
                    Return Language.Literals.ThisChartRequiresAtLeastOneDimension
                ElseIf indicadores.Count = 0 Then
                    Return Language.Literals.ThisChartRequiresAnIndicator
                ElseIf indicadores.Count > 1 Then
                    Return Language.Literals.ThisChartOnlyAllowsOneIndicator
                End If
            End If
        End If

        ' TreeMap skips this coordinate test entirely. For other map types the earlier
        ' geographic-dimension check has already returned when there is none, so First finds an
        ' element here.
        If pType <> PanelType.TreeMap AndAlso dimGeograficas.First.ListadoDeCoordenadas Is Nothing Then
            Return String.Format(Language.Literals.ItWasNotPossibleToObtainTheCoordinatesListForTheDimensionParameterBetweenQuotes, dimGeograficas.First.Alias)
        ElseIf dt.Rows.Count > 2000 Then
            Return Language.Literals.CannotBeRepresentedMapsWithMoreThanTwoThousandRecords
        End If

        Return Nothing

    End Function

    ''' <summary>
    ''' Used only for the date selector. It needs exactly one dimension and one indicator, counting
    ''' all of them. Only after a successful run (Estado is Updated) does it check that the
    ''' DataTable column named by the dimension's AliasInterno holds DateTime values.
    ''' </summary>
    Private Function TextoErrorRange()

        Dim indicadores = Consulta.Columns.Indicadores
        Dim dimensiones = Consulta.Columns.Dimensiones

        If dimensiones.Count <> 1 Or indicadores.Count <> 1 Then
            Return Language.Literals.TheDatePickerCanOnlyBeRepresentedWithADateDimensionAndAnIndicator
        ElseIf Me.Estado = PanelState.Updated AndAlso DataTable.Columns(dimensiones.Single().AliasInterno).DataType IsNot GetType(DateTime) Then
            Return String.Format(Language.Literals.TheDataOfTheDimensionParameterAreNotDates, dimensiones.Single.Alias)
        Else
            Return Nothing
        End If

    End Function

    ''' <summary>
    ''' The scheduler needs at least one DateTime dimension and some other column to show. One date
    ''' column alone, or two date columns with nothing else, returns the second message; one date
    ''' dimension plus one indicator returns Nothing.
    ''' </summary>
    Public Shared Function ComprobacionesDeSchedule(columnas As QueryColumnCollection) As String
        Dim columnasFecha = columnas.DimensionsOfType(Of DateTime).ToList
        If columnasFecha.Count = 0 Then
            Return Language.Literals.TheCalendarNeedsADateDimension
        ElseIf columnas.Count = 1 OrElse (columnasFecha.Count = 2 AndAlso columnas.Count = 2) Then
            Return Language.Literals.TheCalendarRequiresAnyDataToShowInAdditionToTheDate
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' OrElse stops after a non-empty TextoError. The warning checks, and any Estado read they
    ''' make, only run when there is no error text.
    ''' </summary>
    Public Function TieneErrorOAdvertencia() As Boolean
        Return Not String.IsNullOrEmpty(TextoError) OrElse Not String.IsNullOrEmpty(TextoAdvertencia)
    End Function

    ''' <summary>
    ''' A query with no columns counts as not defined. Estado then reports Undefined, and
    ''' TieneQueEjecutarse finds nothing to run.
    ''' </summary>
    Public ReadOnly Property ConsultaBienDefinida As Boolean
        Get
            Return Me.Consulta IsNot Nothing AndAlso Me.Consulta.Columns.Count > 0
        End Get
    End Property

    Public Property Sheet As Sheet
    ''' <summary>
    ''' The getter returns the typed Sheet and the setter throws. A sheet can therefore only be
    ''' assigned through Sheet, Initialize or the constructor that takes one.
    ''' </summary>
    Private Property iPanel_Sheet As ISheet Implements IPanel.Sheet
        Get
            Return Sheet
        End Get
        Set(value As ISheet)
            Throw New NotImplementedException
        End Set
    End Property

    ''' <summary>
    ''' Null-propagates, so it is Nothing while the panel has no sheet. Members that go through it,
    ''' such as Catalogo, PanelSydadexSql and DashboardAllowDataInput, need a sheet with a
    ''' dashboard.
    ''' </summary>
    Public ReadOnly Property Dashboard As Dashboard
        Get
            Return Sheet?.Dashboard
        End Get
    End Property

    ''' <summary>
    ''' Nothing without a sheet. CallParentExecute and CallParentForceExecute only use it once
    ''' IsInitialized is True, while PanelsThatSelectionAffectMe iterates its Panels directly.
    ''' </summary>
    Public ReadOnly Property ParentReport As Report
        Get
            Return Me.Sheet?.Report
        End Get
    End Property
    Private _IsInitialized As Boolean
    Public ReadOnly Property IsInitialized As Boolean
        Get
            Return _IsInitialized
        End Get
    End Property

    ''' <summary>
    ''' Sets the defaults a new panel starts with. Type is written through _TipoPanel, bypassing the
    ''' Type setter, and _PivotTableShowRowTotals is likewise written through its field. The last
    ''' calls run while DataTable still returns the shared EmptyDataTable, so they act on that one
    ''' instance, which is what every panel without data returns.
    ''' </summary>
    Public Sub New()
        Me.AllowPropagateFilters = True
        Me.AllowMoveColumns = True
        Me._TipoPanel = PanelType.Table
        Me.AllowSorting = True
        Me.AllowFilterResult = True
        Me.ShowVerticalLines = True
        Me.ShowHoritzontalLines = True
        Me.ShowGroupbox = False
        Me.TableTotalSummaryLocation = TableTotalSummaryLocation.Bottom
        Me.ShowHeaders = True
        Me.ShowRowHeaders = False
        Me.AdjustWidth = True
        Me.PivotTableColumnTotalsLocation = PivotTableColumnTotalsLocation.Right
        Me.PivotTableShowColumnGrandTotals = True
        Me.PivotTableRowTotalsLocation = PivotTableRowTotalsLocation.InRow
        Me.PivotTableShowRowGrandTotals = True
        Me._PivotTableShowRowTotals = True
        Me.ShowLegend = True
        Me.AnimateChart = False
        Me.ShowCrosshairLines = False
        Me.ChartPalete = ChartPalette.Default
        Me.AlwaysShowZero = True
        Me.GaugeMaxValue = 100
        Me.GaugeMinValue = 0
        Me.GaugeStyleType = GaugeStyleTypes.Default
        Me.MapShapeNumColors = 1
        Me.MapShapeNumSteps = 8
        Me.MapCircleCalculateSizeFromIndicator = True
        Me.RangeChartType = RangeChartType.Area
        RefreshGuid()
        DataTable.AssignDataSet()
        DataTable.DefaultView.RowStateFilter = DataViewRowState.Unchanged Or DataViewRowState.Added Or DataViewRowState.Deleted Or DataViewRowState.ModifiedCurrent
    End Sub

    ''' <summary>
    ''' Unlike the parameterless constructor, this marks the panel initialised. Query and selection
    ''' changes start triggering report execution at once.
    ''' </summary>
    Public Sub New(sheet As Sheet)
        Me.New
        Me.Sheet = sheet
        _IsInitialized = True
    End Sub

    Public Property FontProperties As IFontProperties Implements IPanel.FontProperties

    Public Property IsSelectionRequired As Boolean Implements IPanel.IsSelectionRequired

    Public Property LockQuery As Boolean Implements IPanel.LockQuery

    ''' <summary>
    ''' A read-only dashboard blocks query changes whatever LockQuery says; without a dashboard,
    ''' only LockQuery decides.
    ''' </summary>
    Public ReadOnly Property AllowChangesOnQuery As Boolean
        Get
            If Not Me.Dashboard Is Nothing Then
                Return Not Me.Dashboard.IsReadOnly AndAlso Not LockQuery
            Else
                Return Not LockQuery
            End If
        End Get
    End Property

    Public Property AllowPropagateFilters As Boolean Implements IPanel.AllowPropagateFilters

    Public Property AllowMoveColumns As Boolean Implements IPanel.AllowMoveColumns
    Public Property GridFormat As String Implements IPanel.GridFormat
    Public Property DynamicGridFormat As String Implements IPanel.DynamicGridFormat
    Public Property Name As String Implements IPanel.Name
    Private _TipoPanel As PanelType

    ''' <summary>
    ''' Switching to Scheduler creates SchedulerProperties if none exist. Switching away keeps them,
    ''' so returning to Scheduler reuses the earlier settings.
    ''' </summary>
    Public Property Type As PanelType Implements IPanel.Type
        Get
            Return _TipoPanel
        End Get
        Set(value As PanelType)
            If value = PanelType.Scheduler AndAlso SchedulerProperties Is Nothing Then
                SchedulerProperties = New SchedulerProperties
            End If
            _TipoPanel = value
        End Set
    End Property

    Public Property AllowSorting As Boolean Implements IPanel.AllowSorting
    Public Property AllowFilterResult As Boolean Implements IPanel.AllowFilterResult
    Public Property TableCellMerge As Boolean Implements IPanel.TableCellMerge
    Public Property ShowVerticalLines As Boolean Implements IPanel.ShowVerticalLines
    Public Property ShowHoritzontalLines As Boolean Implements IPanel.ShowHoritzontalLines
    Public Property ShowGroupbox As Boolean Implements IPanel.ShowGroupbox
    Public Property TableTotalSummaryLocation As TableTotalSummaryLocation Implements IPanel.TableTotalSummaryLocation
    Public Property ShowHeaders As Boolean Implements IPanel.ShowHeaders
    Public Property ShowRowHeaders As Boolean Implements IPanel.ShowRowHeaders
    Public Property AdjustWidth As Boolean Implements IPanel.AdjustWidth
    Public Property ShowZebraStripes As Boolean Implements IPanel.ShowZebraStripes
    Public Property ShowSearchPanel As Boolean Implements IPanel.ShowSearchPanel
    Public Property PivotTableColumnTotalsLocation As PivotTableColumnTotalsLocation Implements IPanel.PivotTableColumnTotalsLocation
    Public Property PivotTableShowColumnGrandTotals As Boolean Implements IPanel.PivotTableShowColumnGrandTotals

    Public Property PivotTableShowColumnTotals As Boolean Implements IPanel.PivotTableShowColumnTotals

    Public Property PivotTableRowTotalsLocation As PivotTableRowTotalsLocation Implements IPanel.PivotTableRowTotalsLocation
    Public Property PivotTableShowRowGrandTotals As Boolean Implements IPanel.PivotTableShowRowGrandTotals

    Private _PivotTableShowRowTotals As Boolean

    ''' <summary>
    ''' With totals placed InRow the getter returns True whatever was stored. The stored value is
    ''' kept and shows again once the location changes: set False while InRow and read True, then
    ''' change the location and read False.
    ''' </summary>
    Public Property PivotTableShowRowTotals As Boolean Implements IPanel.PivotTableShowRowTotals
        Get
            If PivotTableRowTotalsLocation = PivotTableRowTotalsLocation.InRow Then
                Return True
            Else
                Return Me._PivotTableShowRowTotals
            End If
        End Get
        Set(value As Boolean)
            Me._PivotTableShowRowTotals = value
        End Set
    End Property
    Public Property ShowLabels As Boolean Implements IPanel.ShowLabels
    Public Property ShowLegend As Boolean Implements IPanel.ShowLegend
    Public Property AnimateChart As Boolean Implements IPanel.AnimateChart
    Public Property ShowCrosshairLines As Boolean Implements IPanel.ShowCrosshairLines
    Public Property ChartPalete As ChartPalette Implements IPanel.ChartPalete
    Public Property AllowHorizontalNavigation As Boolean Implements IPanel.AllowHorizontalNavigation
    Public Property AllowVerticalNavigation As Boolean Implements IPanel.AllowVerticalNavigation
    Public Property AlwaysShowZero As Boolean Implements IPanel.AlwaysShowZero
    Public Property ChartMaxYValue As Double? Implements IPanel.ChartMaxYValue
    Public Property ChartMinYValue As Double? Implements IPanel.ChartMinYValue
    Public Property GaugeMaxValue As Double Implements IPanel.GaugeMaxValue
    Public Property GaugeMinValue As Double Implements IPanel.GaugeMinValue
    Public Property GaugeStyleType As GaugeStyleTypes Implements IPanel.GaugeStyleType
    Public Property GaugeFlipColors As Boolean Implements IPanel.GaugeFlipColors
    Public Property MapShowScale As Boolean Implements IPanel.MapShowScale
    Public Property MapShowNavigationControls As Boolean Implements IPanel.MapShowNavigationControls
    Public Property MapShowCoordinates As Boolean Implements IPanel.MapShowCoordinates
    Public Property MapShapeMaxValue As Double? Implements IPanel.MapShapeMaxValue
    Public Property MapShapeMinValue As Double? Implements IPanel.MapShapeMinValue
    Public Property MapShapeNumColors As Integer Implements IPanel.MapShapeNumColors
    Public Property MapShapeNumSteps As Integer Implements IPanel.MapShapeNumSteps
    Public Property MapCircleCalculateSizeFromIndicator As Boolean Implements IPanel.MapCircleCalculateSizeFromIndicator
    Public Property RangeChartType As RangeChartType Implements IPanel.RangeChartType
    Public Property SchedulerProperties As ISchedulerProperties Implements IPanel.SchedulerProperties
    Public Property ShowMarkers As Boolean Implements IPanel.ShowMarkers

    ''' <summary>
    ''' Default resolves to the dashboard's DefaultChartPalete, which needs a dashboard; any other
    ''' palette is returned as set. The setter writes ChartPalete, so assigning Default here makes
    ''' the getter return the dashboard palette.
    ''' </summary>
    Public Property GraficoPaletaColoresEfectiva As ChartPalette
        Get
            If ChartPalete = ChartPalette.Default Then
                Return Dashboard.DefaultChartPalete
            Else
                Return ChartPalete
            End If
        End Get
        Set(value As ChartPalette)
            ChartPalete = value
        End Set
    End Property

    ''' <summary>
    ''' True only for a chart with exactly two dimensions whose ordering column, found using the
    ''' swap direction from SentidoRealArgumentosIntercambiados, is the effective first dimension.
    ''' </summary>
    Private Function GraficoOrdenandoPorPrimeraDimensionEfectiva() As Boolean
        If Type.EsGrafico Then
            Dim definidoPorUsuario = Type.SentidoRealArgumentosIntercambiados(ArgumentsSwapped)
            Return Columnas.Dimensiones.Count = 2 AndAlso Columnas.ColumnaOrden(definidoPorUsuario) Is Columnas.ColumnaPrimeraDimensionEfectiva(definidoPorUsuario)
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Acts on a chart with two useful dimensions that is ordered by a single column, when that
    ''' column is the effective first dimension. It then gives the effective second dimension Order
    ''' 0 and the first Order -1. The ArgumentsSwapped setter calls this before storing the new
    ''' value, so both lookups use the swap state in force before the change.
    ''' </summary>
    Private Sub CambiarOrdenSiDebe()
        If Me.IsInitialized AndAlso Type.EsGrafico() AndAlso Columnas.DimensionesUtiles.Count = 2 Then
            Dim ordenes = Columnas.ColumnasOrden.ToList
            Dim definidoPorUsuario = Type.SentidoRealArgumentosIntercambiados(ArgumentsSwapped)
            If ordenes.Count = 1 Then
                Dim primeraDimensionEfectiva = Columnas.ColumnaPrimeraDimensionEfectiva(definidoPorUsuario)
                If ordenes.Single Is primeraDimensionEfectiva Then
                    Columnas.ColumnaSegundaDimensionEfectiva(Type.SentidoRealArgumentosIntercambiados(ArgumentsSwapped)).Order = 0
                    primeraDimensionEfectiva.Order = -1
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Backing field for ArgumentsSwapped.
    ''' </summary>
    Private _GraficoArgumentosIntercambiados As Boolean

    Public Property ArgumentsSwapped As Boolean Implements IPanel.ArgumentsSwapped

        Set(value As Boolean)
            ' Skipped when no query is set, because Columnas then returns Nothing and
            ' CambiarOrdenSiDebe reads from it.
            If _Consulta IsNot Nothing Then CambiarOrdenSiDebe()
            _GraficoArgumentosIntercambiados = value
        End Set

        Get
            Return _GraficoArgumentosIntercambiados
        End Get

    End Property

    ''' <summary>
    ''' Zero when no query is set, so the gauge check counts no indicators before a query exists.
    ''' </summary>
    Public ReadOnly Property NumIndicadores As Integer
        Get
            If Consulta IsNot Nothing Then
                Return Consulta.NumIndicadores
            Else
                Return 0
            End If
        End Get
    End Property

    Public Property ShowFilters As Boolean Implements IPanel.ShowFilters

    ''' <summary>
    ''' Raised by the DataTable setter on every assignment, including the Nothing that ExcuteAsync
    ''' sets before running.
    ''' </summary>
    Public Event QueryUpdated As EventHandler

    ''' <summary>
    ''' Declared WithEvents so that UpdateQuery handles RequestUpdateEvent of whichever query is
    ''' stored. Assigning a new query through ChangeQuery moves the handler to it.
    ''' </summary>
    Private WithEvents _Consulta As Query

    ''' <summary>
    ''' Obtiene o establece la consulta que alimenta al panel.
    ''' </summary>
    Public Property Consulta As Query
        Get
            Return _Consulta
        End Get
        Set(value As Query)
            ' Order matters. ChangeQuery stores the query and points it back at this panel, then
            ' ParameterDependent links the query to the dashboard. Only after that, and only if
            ' the sheet is visible, does the report run pending panels. PanelQuery's setter does
            ' only the first step.
            ChangeQuery(value)
            value.ParameterDependent = Me.Dashboard
            If Me.Sheet.EsVisible Then
                CallParentExecute()
            End If
        End Set
    End Property

    Public Property PanelQuery As IQuery Implements IPanel.PanelQuery
        Get
            Return Me.Consulta
        End Get
        Set(value As IQuery)
            ChangeQuery(CType(value, Query))
        End Set
    End Property

    ''' <summary>
    ''' Keeps the two-way link: the panel holds the query, and the query's Panel points back here.
    ''' </summary>
    Private Sub ChangeQuery(query As Query)
        _Consulta = query
        query.Panel = Me
    End Sub

    ''' <summary>
    ''' Nothing when no query is set, so callers that go on to use the collection need a query.
    ''' </summary>
    Private Function Columnas() As QueryColumnCollection
        Return Consulta?.Columns
    End Function

    ''' <summary>
    ''' Returns the SQL fragments this panel's selection adds to the panels it affects. No query
    ''' gives none. A selection on a bundled query gives one IS IN subquery over an unbundled clone,
    ''' and a plain selection gives Seleccion.SydadexSql. Without a selection, a final or top filter
    ''' still restricts other panels with IS IN over the whole panel SQL. Otherwise nothing is
    ''' returned.
    ''' </summary>
    Friend Function SelectionFilters() As IEnumerable(Of String)

        Dim query = CType(Me.PanelQuery, Query)
        ' A selection only counts when RowsSeleccionadas yields rows. That getter returns none
        ' when 35 or more rows match after the data changed, so such a selection contributes no
        ' filter here.
        Dim selection = Me.TieneSeleccion AndAlso Me.RowsSeleccionadas.Count <> 0

        If query Is Nothing Then
            Return {}
        ElseIf selection And query.IsBundled Then
            ' Works on a clone, so unbundling and setting the final filter never change the
            ' panel's own query.
            Dim unbundleQuery = CType(Me.PanelQuery.SydadexClone, Query)
            unbundleQuery.IsBundled = False
            With unbundleQuery
                ' Only columns whose bundle type is Extra take part. Each one is filtered by its
                ' internal alias passed through Encorcheta, so the selected-row predicate targets
                ' the clone's output columns.
                Dim extraDimensions = .Columns.Where(Function(c) c.ActualBundle.BundleType = BundleType.Extra).ToList
                extraDimensions.ForEach(Sub(c) c.SydadexSqlForFilter = c.AliasInterno.Encorcheta)
                Dim predicate = New FilasSeleccionadas(extraDimensions, Me.RowsSeleccionadas).SydadexSql.JoinAND.ToExpression(Nothing)
                .FinalFilter = New ExpressionFilterable(predicate)
                Dim distinct = AditionalFilters.Distinct.ToList
                ' Duplicate filters are dropped and the rest are joined by a line break and AND:
                ' two filters a and b become "a", a new line, then "AND b". The clone's SQL with
                ' these filters is wrapped between "IS IN (" and ")".
                Dim filters = String.Join(vbCrLf & "AND ", AditionalFilters.Distinct.ToList)
                Return {JoinLines({"IS IN (", .SydadexSqlSinGuids(filters).TabuladoTalCual, ")"})}
            End With
        ElseIf selection Then
            Return Me.Seleccion.SydadexSql
        ElseIf query.FinalFilter IsNot Nothing Or query.IsUsingTopFilter Then
            Return {JoinLines({"IS IN (", PanelSydadexSql().TabuladoTalCual, ")"})}
        Else
            Return {}
        End If
    End Function

    ''' <summary>
    ''' Collects filters in a fixed order. First come the report's filters for this query. Next come
    ''' predicates of other panels on the same sheet that affect this panel and that this query is
    ''' compatible with. Last come the SelectionFilters of every panel whose selection affects this
    ''' one. Duplicates are kept here, and callers remove them with Distinct.
    ''' </summary>
    Friend Function AditionalFilters() As List(Of String)

        Dim returnList As New List(Of String)

        If ParentReport IsNot Nothing Then
            Dim ReportFilters = ParentReport.FiltersFor(Consulta).ToList
            If ReportFilters.Count > 0 Then
                returnList.AddRange(ReportFilters)
            End If
        End If

        If Sheet IsNot Nothing Then
            For Each p In Sheet.Paneles.ExceptOne(Me)
                For Each predi In p.PredicatesThatAffects(Me)
                    ' Predicates that the query isn't compatible with are skipped rather than
                    ' raising an error.
                    If Consulta.EsCompatibleCon(predi) Then
                        returnList.Add(predi.SydadexSqlWithParentesisIfNeeded)
                    End If
                Next
            Next
        End If

        ' Each affecting panel's SelectionFilters may build SQL from its own AditionalFilters, so
        ' filters pass along chains of panels.
        returnList.AddRange(PanelsThatSelectionAffectMe.SelectMany(Function(p) p.SelectionFilters))

        Return returnList

    End Function

    ''' <summary>
    ''' Cached per report seed. While ParentReport.RememberSydadexSqlSeed converts to the same
    ''' string, the first SQL built is returned without rebuilding, so changes that alter the SQL
    ''' are only seen once the seed's text changes.
    ''' </summary>
    Public Function SydadexSql() As String

        Dim key = ParentReport?.RememberSydadexSqlSeed
        Return MemSydadexSql.GetOrAdd(key.ToString, Function() PanelSydadexSql())

    End Function

    ''' <summary>
    ''' Per-panel cache for SydadexSql, keyed by the seed string.
    ''' </summary>
    Private ReadOnly MemSydadexSql As New Memorizer(Of String)

    ''' <summary>
    ''' Upper bound on re-matched selected rows; at this count or above, RowsSeleccionadas drops the
    ''' selection.
    ''' </summary>
    Private Const NumeroMaximoDefilasSeleccionadasAlCambiarLaConsulta As Integer = 35

    ''' <summary>
    ''' Nothing means no selection. TieneSeleccion, ClearSelection and the RowsSeleccionadas setter
    ''' all rely on this.
    ''' </summary>
    Private Seleccion As FilasSeleccionadas

    ''' <summary>
    ''' Shared by every panel. When True, selecting rows behaves as if Ctrl were held, so selections
    ''' on other panels are not cleared.
    ''' </summary>
    Friend Shared SimulatingCtrlKeyPressed As Boolean

    ''' <summary>
    ''' SydadexSql with the catalog's guids removed, so it shares the cached value.
    ''' </summary>
    Public Function SydadexSqlSinGuids() As String
        Return Catalogo.RemoveGuids(SydadexSql)
    End Function

    ''' <summary>
    ''' Rebuilt on every call with no cache. The distinct additional filters are joined the same way
    ''' SelectionFilters joins them.
    ''' </summary>
    Private Function SydadexSqlWithAdditionalFilters() As String

        Dim filterExperession = String.Join(vbCrLf & "AND ", AditionalFilters.Distinct.ToList)
        Return Consulta.SydadexSqlSinGuids(filterExperession)

    End Function

    Private Function PanelSydadexSql() As String

        Dim query = Me.SydadexSqlWithAdditionalFilters
        Dim parameters = Me.Dashboard.Parameters.ToList
        If parameters.IsNullOrEmpty Then
            Return query
        Else
            Dim sqlParams = Catalogo.SqlVariablesEn(query).ToStringList
            parameters = parameters.Where(Function(p) sqlParams.Contains("@" & p.ParamKey)).ToList
            Return parameters.AttachHeaderTo(query)
        End If

    End Function

    ''' <summary>
    ''' Reads variables from the SQL without the parameter header, and is empty when no query is
    ''' set.
    ''' </summary>
    Public ReadOnly Property VariablesUsed As IEnumerable(Of String)
        Get
            If PanelQuery IsNot Nothing Then
                Dim sql = SydadexSqlWithAdditionalFilters()
                Return Catalogo.SqlVariablesEn(sql)
            Else
                Return {}
            End If
        End Get
    End Property

    ''' <summary>
    ''' Skips variables that have no matching dashboard parameter, and all variables when there is
    ''' no dashboard.
    ''' </summary>
    Public ReadOnly Property ParametersUsed As IEnumerable(Of Parameter)
        Get
            Return VariablesUsed.Select(Function(var) Dashboard?.GetParameter(var)).SkipNulls
        End Get
    End Property

    Public ReadOnly Property TieneSeleccion As Boolean
        Get
            Return Not Seleccion.IsNullOrEmpty
        End Get
    End Property

    ''' <summary>
    ''' Walks the default view, so row views come in the view's order and pass its row filter. The
    ''' result is built into a new list on each call.
    ''' </summary>
    Public ReadOnly Property RowViewsSeleccionadas As IEnumerable(Of DataRowView)
        Get
            Return DataTable.DefaultView.Cast(Of Object).Select(Function(r) CType(r, DataRowView)).Where(Function(r) Seleccion.EstaSeleccionado(r.Row)).ToList
        End Get
    End Property

    ''' <summary>
    ''' When the first initially selected row has become Detached, the selection is re-matched
    ''' against the current table, stopping at 35 matches. Up to 34 matches are returned; 35 or more
    ''' return none, which other code treats as no selection. Otherwise the initial rows are
    ''' returned as stored.
    ''' </summary>
    Public Property RowsSeleccionadas As IEnumerable(Of DataRow)
        Get
            If TieneSeleccion Then
                If Seleccion.DataRowsIniciales.First.RowState = DataRowState.Detached Then
                    Dim filas = DataTable.Rows.Cast(Of Object).Select(Function(r) CType(r, DataRow)).Where(Function(r) Seleccion.EstaSeleccionado(r)).Take(NumeroMaximoDefilasSeleccionadasAlCambiarLaConsulta).ToList
                    If filas.Count >= NumeroMaximoDefilasSeleccionadasAlCambiarLaConsulta Then
                        Return {}
                    Else
                        Return filas
                    End If
                Else
                    Return Seleccion.DataRowsIniciales
                End If
            Else
                Return {}
            End If
        End Get
        Set(value As IEnumerable(Of DataRow))
            Dim teniaSeleccion = TieneSeleccion
            ' Nothing, an empty list, or as many rows as the table has all clear the selection, so
            ' picking every row means no filter. Only a panel that had a selection re-executes the
            ' report when cleared.
            If value Is Nothing OrElse value.Count = 0 OrElse DataTable IsNot Nothing AndAlso value.Count = DataTable.Rows.Count Then
                Seleccion = Nothing
                If teniaSeleccion Then
                    CallParentExecute()
                End If
            Else
                ' This runs before the timestamp and the selection change. If this panel had no
                ' selection, its TimestampSeleccion is still Date.MaxValue, so every propagating
                ' panel on the sheet that has a selection counts as earlier and is cleared.
                If NeedClearSelectionOnOtherPanels() Then
                    ClearSelectionOnOtherPanels()
                End If
                ' The timestamp is set only on the first selection, so extending or changing a
                ' selection keeps its place in the ordering.
                If Not teniaSeleccion Then
                    TimestampSeleccion = Date.Now
                End If
                ' A new FilasSeleccionadas replaces the old one each time, and the report then
                ' runs pending panels.
                Seleccion = New FilasSeleccionadas(Consulta, value)
                CallParentExecute()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Clearing only happens with full propagation, when this panel propagates filters, and when
    ''' Ctrl (real or simulated) is not held. Sheet must be set.
    ''' </summary>
    Private Function NeedClearSelectionOnOtherPanels() As Boolean
        Return AllowPropagateFilters AndAlso Sheet.PropagationMode = PropagationMode.Full AndAlso Not IsCtrlKeyPressed()
    End Function

    Private Function IsCtrlKeyPressed() As Boolean
        Return Device.IsControlKeyDown OrElse SimulatingCtrlKeyPressed
    End Function

    Private Sub ClearSelectionOnOtherPanels()
        For Each p In PanelsThatSelectionAffectMe()
            p.ClearSelection()
        Next
    End Sub

    ''' <summary>
    ''' Resets only the selection and ValoresSeleccionados. It neither re-executes nor changes the
    ''' stored timestamp, which TimestampSeleccion hides anyway while nothing is selected.
    ''' </summary>
    Friend Sub ClearSelection()
        Seleccion = Nothing
        ValoresSeleccionados = {}
    End Sub

    Public Property ValoresSeleccionados As IEnumerable(Of Object)

    ''' <summary>
    ''' Date.MaxValue until a first selection sets it.
    ''' </summary>
    Private _TimestampSeleccion As Date = Date.MaxValue

    ''' <summary>
    ''' Reports Date.MaxValue when nothing is selected. In full propagation, a panel without a
    ''' selection is therefore never earlier than another panel.
    ''' </summary>
    Friend Property TimestampSeleccion As Date
        Get
            If TieneSeleccion Then
                Return _TimestampSeleccion
            Else
                Return Date.MaxValue
            End If
        End Get
        Set(value As Date)
            _TimestampSeleccion = value
        End Set
    End Property

    ''' <summary>
    ''' All other panels of the report, on any sheet; empty without a report.
    ''' </summary>
    Public Function PanelesHermanos() As IEnumerable(Of DataPanel)
        If ParentReport Is Nothing Then
            Return {}
        Else
            Return ParentReport.Panels.Where(Function(p) p IsNot Me).ToList
        End If
    End Function

    ''' <summary>
    ''' Shared placeholder returned while a panel has no data, so DataTable is never Nothing.
    ''' </summary>
    Private Shared EmptyDataTable As New DataTable

    Private _DataTable As DataTable = EmptyDataTable

    ''' <summary>
    ''' Cache for DataTablePivotado, rebuilt only while DataTablePivotadoActualizado is False.
    ''' </summary>
    Private _DataTablePivotado As New DataTable

    ''' <summary>
    ''' Reset by every DataTable assignment and set again when DataTablePivotado runs its rebuild
    ''' branch.
    ''' </summary>
    Friend DataTablePivotadoActualizado As Boolean

    Public Property DataTable As DataTable
        Get
            Return _DataTable
        End Get
        Set(value As DataTable)
            ' Nothing is replaced by EmptyDataTable. In that case the selection isn't re-applied
            ' and no pending execution starts.
            If value Is Nothing Then
                _DataTable = EmptyDataTable
            Else
                _DataTable = value
                ' Reads the selection and writes it back so it is re-applied to the new table. A
                ' detached selection is re-matched, and one matching no rows or every row is
                ' cleared. A surviving selection always makes the report run pending panels again,
                ' and a cleared one does so when there was one before.
                RowsSeleccionadas = RowsSeleccionadas
                ' When the dashboard doesn't execute queries automatically, a new result still
                ' triggers ExecutePending on the report's panels, except under tests.
                If IsInitialized AndAlso Not Me.Dashboard.ExecuteQueriesAutomatically AndAlso Not CurrentDomain.IsTesting Then
                    ParentReport.Panels.ExecutePending()
                End If
            End If
            DataTablePivotadoActualizado = False
            RaiseEvent QueryUpdated(Me, EventArgs.Empty)
        End Set
    End Property

    ''' <summary>
    ''' Rebuilds only when the cache is stale, the panel is Updated and there are at most two
    ''' enabled dimensions; otherwise the previous pivot is returned. No dimension pivots with no
    ''' key. One dimension pivots on it, following its ListOfValues, ascending unless its OrderMode
    ''' is Desc. Two dimensions need exactly one indicator; with more indicators no table is built,
    ''' yet the flag is still set, so the earlier pivot is returned until DataTable changes.
    ''' </summary>
    Public Function DataTablePivotado() As DataTable
        Dim dimensiones = Consulta.Columns.Dimensiones.Where(Function(c) c.IsEnabled).ToList
        If Not DataTablePivotadoActualizado AndAlso Estado = PanelState.Updated AndAlso dimensiones.Count <= 2 Then
            If dimensiones.Count = 0 Then
                _DataTablePivotado = DataTable.PivotTable(Nothing)
            Else
                Dim primeraDimension = dimensiones.FirstOrDefault
                Dim indicadores = Consulta.Columns.Indicadores
                If dimensiones.Count = 1 Then
                    _DataTablePivotado = DataTable.PivotTable(primeraDimension.AliasInterno, primeraDimension.ListOfValues, primeraDimension.OrderMode <> OrderMode.Desc)
                ElseIf dimensiones.Count = 2 AndAlso indicadores.Count = 1 Then
                    Dim segundaDimension = dimensiones.ElementAt(1)
                    _DataTablePivotado = DataTable.PivotTableFiltrando(segundaDimension.AliasInterno, primeraDimension.AliasInterno, indicadores.Single.AliasInterno, primeraDimension.ListOfValues, primeraDimension.OrderMode <> OrderMode.Desc)
                End If
            End If
            DataTablePivotadoActualizado = True
        End If
        Return _DataTablePivotado
    End Function

    ''' <summary>
    ''' Pivot tables use the pivoted table, and so do charts that allow swapping, have the effective
    ''' swap on and have a single dimension. Everything else uses DataTable as loaded.
    ''' </summary>
    Public ReadOnly Property DataTableActivo As DataTable
        Get
            If Type = PanelType.PivotTable Then
                Return DataTablePivotado()
            ElseIf Type.EsGrafico AndAlso Type.PermiteIntercambiarArgumentos AndAlso Type.SentidoRealArgumentosIntercambiados(ArgumentsSwapped) AndAlso Consulta.Columns.Dimensiones.Count = 1 Then
                Return DataTablePivotado()
            Else
                Return DataTable
            End If
        End Get
    End Property

    Private Sub UpdateQuery(sender As Object, e As EventArgs) Handles _Consulta.RequestUpdateEvent
        ' Column moves (a Move collection change) only reorder and don't re-execute; any other
        ' request does. With no columns left, the current rows are cleared first, which acts on
        ' EmptyDataTable when the panel has no data.
        If Not TypeOf (e) Is Specialized.NotifyCollectionChangedEventArgs OrElse CType(e, Specialized.NotifyCollectionChangedEventArgs).Action <> Specialized.NotifyCollectionChangedAction.Move Then
            If Consulta.Columns.Count = 0 Then
                DataTable.Rows.Clear()
            End If
            CallParentExecute()
        End If
    End Sub

    ''' <summary>
    ''' Set by ExcuteAsync before each run. Estado reads it, and ExcuteAsync compares it by
    ''' reference to discard the results of superseded runs.
    ''' </summary>
    Public Property UltimoLog As LogQuery

    ''' <summary>
    ''' ExecuteQuery appends every request it creates, so the list grows with each execution.
    ''' </summary>
    Public ReadOnly SydadexSqlRequests As New List(Of SydadexSqlExecutionRequest)

    ''' <summary>
    ''' Copies the settings through a serialise and deserialise round trip, then gives the copy this
    ''' sheet and a cloned query. The query is assigned before _IsInitialized is set, so the
    ''' execution call in the Consulta setter does nothing. The copy is then added to the sheet.
    ''' </summary>
    Public Function Duplicar() As DataPanel
        Dim p = Me.SydadexSerialize().SydadexDeserialize(Of DataPanel)()
        p.Sheet = Me.Sheet
        p.Consulta = Consulta.Clone()
        p._IsInitialized = True
        Me.Sheet.Paneles.Add(p)
        Return p
    End Function

    ''' <summary>
    ''' Does nothing when the panel isn't in its sheet's list.
    ''' </summary>
    Public Sub Eliminar()
        If Sheet.Paneles.Contains(Me) Then
            Sheet.Paneles.Remove(Me)
        End If
    End Sub

    ''' <summary>
    ''' False while there is no log. ReejecutarConsulta sets it to force Estado back to Pending.
    ''' </summary>
    Public Property Expired As Boolean
        Get
            Return UltimoLog IsNot Nothing AndAlso UltimoLog.Expired
        End Get
        Set(value As Boolean)
            If UltimoLog IsNot Nothing Then
                UltimoLog.Expired = True
            End If
        End Set
    End Property

    Public Property DataInputAllowDelete As Boolean Implements IPanel.DataInputAllowDelete

    Public Property DataInputAllowInsert As Boolean Implements IPanel.DataInputAllowInsert

    Public Property DataInputBussinessActionForRows As String Implements IPanel.DataInputBussinessActionForRows

    Public Property DataInputBussinessActionAtBeginning As String Implements IPanel.DataInputBussinessActionAtBeginning

    Public Property DataInputBussinessActionAtEnd As String Implements IPanel.DataInputBussinessActionAtEnd

    ''' <summary>
    ''' Accumulates the log of every AceptarCambios call, whether it succeeded or failed.
    ''' </summary>
    Public ReadOnly LogDataInput As New Text.StringBuilder

    ''' <summary>
    ''' The request currently running. The next ExecuteQuery cancels it before starting another.
    ''' </summary>
    Private RunningRequest As SydadexSqlExecutionRequest

    ''' <summary>
    ''' Needs the dashboard to allow data input and at least one column whose DataInputType is not
    ''' None.
    ''' </summary>
    Public ReadOnly Property EsPanelDataInput As Boolean
        Get
            Return DashboardAllowDataInput AndAlso DataInputColumnas.Count <> 0
        End Get
    End Property

    Public Function DataInputColumnas() As IEnumerable(Of IQueryColumn)
        Dim columns = Columnas()
        Return columns.Where(Function(c) c.DataInputType <> ColumnDataInputType.None)
    End Function

    Public ReadOnly Property DashboardAllowDataInput As Boolean
        Get
            Return Me.Dashboard.AllowDataInput
        End Get
    End Property

    ''' <summary>
    ''' GetChanges returns Nothing when no row changed, and then only a warning is shown. Otherwise
    ''' the start action, one action per changed row and the end action run in that order on the
    ''' dashboard's active data source, each only if configured. The first exception stops the rest,
    ''' and any exception that is not a SydadexException is wrapped in one with the error literal.
    ''' The log is appended to LogDataInput either way.
    ''' </summary>
    Public Sub AceptarCambios()

        Dim dtCambios = DataTable.GetChanges
        If dtCambios IsNot Nothing Then
            Dim log As New Text.StringBuilder
            Dim context As New EngineContext()
            Dim excepcion As Exception = Nothing

            context.Connection = Me.Dashboard.DataSourceActivo
            Try

                If Not DataInputBussinessActionAtBeginning.IsNullOrEmpty Then
                    EjecutarAccionDeNegocioAlPrincipio(context, log)
                End If
                If Not DataInputBussinessActionForRows.IsNullOrEmpty Then
                    EjecutarAccionesDeNegocioParaRows(dtCambios, context, log)
                End If
                If Not DataInputBussinessActionAtEnd.IsNullOrEmpty Then
                    EjecutarAccionDeNegocioAlFinal(context, log)
                End If
            Catch ex As SydadexException
                excepcion = ex
            Catch ex As Exception
                excepcion = New SydadexException(String.Format(Language.Literals.ErrorInsertingDataColonParameterParameter, ex.Message), ex, False)
            Finally
                ' On failure, the error is shown with the log of what ran. On success, the panel
                ' re-runs its query asynchronously and then confirms.
                If excepcion IsNot Nothing Then
                    UserInteraction.Box(excepcion, log.ToString)
                Else
                    Me.ExcuteAsync()
                    UserInteraction.Box(Language.Literals.ActionExecutedSuccessfully)
                End If
                Me.LogDataInput.AppendLine(Language.Literals.TitleBetweenHyphensExecutionUpperCase)
                Me.LogDataInput.AppendLine(log.ToString)
            End Try

        Else
            UserInteraction.BoxWarning(Language.Literals.NoChangesDetected)
        End If

    End Sub

    ''' <summary>
    ''' For each changed row, the row's values are applied to the DataInputBussinessActionForRows
    ''' template and the resulting statement is executed. AcceptChanges then acts on the row of the
    ''' copy that GetChanges returned, not on DataTable. An exception leaves the earlier rows'
    ''' statements already executed.
    ''' </summary>
    Private Sub EjecutarAccionesDeNegocioParaRows(ByVal dtCambios As DataTable, ByVal context As EngineContext, ByVal log As Text.StringBuilder)

        For Each dr As DataRow In dtCambios.Rows
            Dim source = context.Connection
            Dim sql = dr.ToExpressionDictionary.ApplyValues(Me.DataInputBussinessActionForRows)
            log.AppendLine(sql)
            log.AppendLine()
            source.ExecuteNonQuery(sql)
            dr.AcceptChanges()
            log.AppendLine()
            log.AppendLine()
            log.AppendLine()
        Next
        log.AppendLine(Language.Literals.EachRowActionExecutedSuccessfully)
    End Sub

    ''' <summary>
    ''' Runs the configured statement once, before any row action.
    ''' </summary>
    Private Sub EjecutarAccionDeNegocioAlPrincipio(ByVal context As EngineContext, ByVal log As Text.StringBuilder)
        context.Connection.ExecuteNonQuery(Me.DataInputBussinessActionAtBeginning)
        log.AppendLine(Language.Literals.InitialActionExecutedSuccessfully)
    End Sub

    ''' <summary>
    ''' Reached only when every earlier action succeeded, since an exception skips it.
    ''' </summary>
    Private Sub EjecutarAccionDeNegocioAlFinal(ByVal context As EngineContext, ByVal log As Text.StringBuilder)
        context.Connection.ExecuteNonQuery(Me.DataInputBussinessActionAtEnd)
        log.AppendLine(Language.Literals.EndActionExecutedSuccessfully)
    End Sub

    ''' <summary>
    ''' Reverts every pending edit in the current DataTable to its last accepted values.
    ''' </summary>
    Public Sub DescartarCambios()
        DataTable.RejectChanges()
    End Sub

    ''' <summary>
    ''' True only when the query has columns, the sheet is visible, Estado is Pending (not
    ''' PendingSelection) and the dashboard runs queries automatically.
    ''' </summary>
    Public Function TieneQueEjecutarse() As Boolean
        Return Me.ConsultaBienDefinida AndAlso Sheet.EsVisible AndAlso Estado = PanelState.Pending AndAlso Dashboard.ExecuteQueriesAutomatically
    End Function

    ''' <summary>
    ''' Copies into this panel the values of p's readable and writable properties, except the five
    ''' names listed; it first gives p this panel's sheet. Each value goes through its setter, so
    ''' setters with side effects (Type, ArgumentsSwapped, DataTable, RowsSeleccionadas and others)
    ''' run during the copy, in whatever order reflection returns them. Last, this panel receives a
    ''' clone of p's query.
    ''' </summary>
    Public Sub CopyPanelProperties(p As DataPanel)
        p.Sheet = Me.Sheet 'Esta línea debe de ir justo aquí
        Dim properties = Me.GetType.GetProperties
        Dim a = From _prop In properties Where _prop.CanWrite AndAlso _prop.CanRead AndAlso Not {"Sheet", "Consulta", "Query", "Guid", "GraficoPaletaColoresEfectiva"}.Contains(_prop.Name)
        For Each prop In a
            prop.SetValue(Me, prop.GetValue(p))
        Next
        Me.Consulta = p.Consulta.Clone
    End Sub

    ''' <summary>
    ''' Marking the log expired stops Estado from treating it as current, and the forced execution
    ''' then runs the panel again.
    ''' </summary>
    Public Sub ReejecutarConsulta()
        Expired = True
        CallParentForceExecute()
    End Sub

    ''' <summary>
    ''' A panel that requires a selection blocks the panels that depend on it until rows are
    ''' selected.
    ''' </summary>
    Friend Function ImpideEjecuionEnPanelesDependientes() As Boolean
        Return IsSelectionRequired AndAlso Not TieneSeleccion
    End Function

    ''' <summary>
    ''' True when any panel whose selection affects this one blocks its dependents. Estado then
    ''' reports PendingSelection, and ExcuteAsync does nothing.
    ''' </summary>
    Friend Function IsPendingForPreviousSelection() As Boolean
        Return PanelsThatSelectionAffectMe().Any(Function(p) p.ImpideEjecuionEnPanelesDependientes)
    End Function

    ''' <summary>
    ''' Needs ParentReport once the panel is initialised.
    ''' </summary>
    Private Sub CallParentExecute()
        If Me.IsInitialized Then ParentReport.ExecutePendingPanels()
    End Sub

    Private Sub CallParentForceExecute()
        If Me.IsInitialized Then ParentReport.ForceExecutePendingPanels()
    End Sub

    ''' <summary>
    ''' Records the sheet and panel names on the log, cancels the previous request, registers the
    ''' new one and runs it through the catalog. Failures are caught and stored on log.Exception,
    ''' and Nothing is returned, which the DataTable setter turns into EmptyDataTable.
    ''' </summary>
    Private Function ExecuteQuery(log As LogQuery) As DataTable
        log.SheetName = Sheet.Nombre
        log.PanelName = Me.Name
        RunningRequest?.Cancel()
        Try
            ' Uses the cached SydadexSql, so the text that runs is whatever the current report
            ' seed maps to.
            Dim csq = New SydadexSqlExecutionRequest(SydadexSql, Catalogo.EngineContext) With {.Name = Language.Literals.PanelQuery}
            If Not Me.Name.IsNullOrEmpty Then csq.Name &= " " & Me.Name.Entreparentesis
            RunningRequest = csq
            SydadexSqlRequests.Add(csq)
            log.SydadexSqlExecutionRequest = csq
            Return Catalogo.ExecuteQuery(csq)
        Catch ex As Exception
            log.Exception = ex
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Read-only view of a panel for inspection. Each property reads the live value when accessed,
    ''' so reading Estado or related members here has the same side effects as on the panel itself,
    ''' EstadoCambiado included.
    ''' </summary>
    Public Class PanelDebug
        Implements DataPanel.IPanel_Debug

        Private ReadOnly Panel As DataPanel

        Public Sub New(p As DataPanel)
            Me.Panel = p
        End Sub


        Public ReadOnly Property Estado As PanelState Implements IPanel_Debug.Estado
            Get
                Return Panel.Estado
            End Get
        End Property

        Public ReadOnly Property TextoError As String Implements IPanel_Debug.TextoError
            Get
                Return Panel.TextoError
            End Get
        End Property

        Public ReadOnly Property TextoAdvertencia As String Implements IPanel_Debug.TextoAdvertencia
            Get
                Return Panel.TextoAdvertencia
            End Get
        End Property

        ''' <summary>
        ''' Runs the pivot-table checks directly, whatever TextoAdvertencia would report first.
        ''' Needs a query.
        ''' </summary>
        Public ReadOnly Property TextoErrorTablas As String Implements IPanel_Debug.TextoErrorTablas
            Get
                Return TablesVerifications(Panel.Consulta.Columns, Panel.Type)
            End Get
        End Property

        Public ReadOnly Property TieneErrorOAdvertencia As Boolean Implements IPanel_Debug.TieneErrorOAdvertencia
            Get
                Return Panel.TieneErrorOAdvertencia
            End Get
        End Property

        Public ReadOnly Property ConsultaBienDefinida As Boolean Implements IPanel_Debug.ConsultaBienDefinida
            Get
                Return Panel.ConsultaBienDefinida
            End Get
        End Property

        Public ReadOnly Property TieneSheet As Boolean Implements IPanel_Debug.TieneSheet
            Get
                Return Panel.Sheet IsNot Nothing
            End Get
        End Property

        Public ReadOnly Property SheetEsVisible As Boolean Implements IPanel_Debug.SheetEsVisible
            Get
                Return Me.TieneSheet AndAlso Panel.Sheet.EsVisible
            End Get
        End Property

        Public ReadOnly Property TieneReport As Boolean Implements IPanel_Debug.TieneReport
            Get
                Return Panel.ParentReport IsNot Nothing
            End Get
        End Property

        Public ReadOnly Property PanelesDeLosQueDepende As IEnumerable(Of DataPanel.IPanel_Debug) Implements IPanel_Debug.PanelesDeLosQueDepende
            Get
                ' Wraps each upstream panel lazily, so every enumeration creates new wrappers.
                Return Panel.PanelsThatSelectionAffectMe.Select(Function(p) New PanelDebug(p))
            End Get
        End Property

        Public ReadOnly Property Name As String Implements IPanel_Debug.Name
            Get
                Return Panel.Name
            End Get
        End Property

        Public ReadOnly Property Query1 As IQuery Implements IPanel_Debug.Query1
            Get
                Return Panel.Consulta
            End Get
        End Property


        Public ReadOnly Property Type As PanelType Implements IPanel_Debug.Type
            Get
                Return Panel.Type
            End Get
        End Property

        Public ReadOnly Property LockQuery As Boolean Implements IPanel_Debug.LockQuery
            Get
                Return Panel.LockQuery
            End Get
        End Property

        Public ReadOnly Property ShowFilters As Boolean Implements DataPanel.IPanel_Debug.ShowFilters
            Get
                Return Panel.ShowFilters
            End Get
        End Property

        Public ReadOnly Property AllowMoveColumns As Boolean Implements IPanel_Debug.AllowMoveColumns
            Get
                Return Panel.AllowMoveColumns
            End Get
        End Property

        Public ReadOnly Property IsSelectionRequired As Boolean Implements IPanel_Debug.IsSelectionRequired
            Get
                Return Panel.IsSelectionRequired
            End Get
        End Property

        Public ReadOnly Property GridFormat As String Implements IPanel_Debug.GridFormat
            Get
                Return Panel.GridFormat
            End Get
        End Property

        Public ReadOnly Property DynamicGridFormat As String Implements IPanel_Debug.DynamicGridFormat
            Get
                Return Panel.DynamicGridFormat
            End Get
        End Property

        Public ReadOnly Property AllowSorting As Boolean Implements IPanel_Debug.AllowSorting
            Get
                Return Panel.AllowSorting
            End Get
        End Property

        Public ReadOnly Property AllowFilterResult As Boolean Implements IPanel_Debug.AllowFilterResult
            Get
                Return Panel.AllowFilterResult
            End Get
        End Property

        Public ReadOnly Property TableCellMerge As Boolean Implements IPanel_Debug.TableCellMerge
            Get
                Return Panel.TableCellMerge
            End Get
        End Property

        Public ReadOnly Property ShowVerticalLines As Boolean Implements IPanel_Debug.ShowVerticalLines
            Get
                Return Panel.ShowVerticalLines
            End Get
        End Property

        Public ReadOnly Property ShowHoritzontalLines As Boolean Implements IPanel_Debug.ShowHoritzontalLines
            Get
                Return Panel.ShowHoritzontalLines
            End Get
        End Property

        Public ReadOnly Property ShowZebraStripes As Boolean Implements IPanel_Debug.ShowZebraStripes
            Get
                Return Panel.ShowZebraStripes
            End Get
        End Property

        Public ReadOnly Property ShowGroupbox As Boolean Implements IPanel_Debug.ShowGroupbox
            Get
                Return Panel.ShowGroupbox
            End Get
        End Property

        Public ReadOnly Property ShowHeaders As Boolean Implements IPanel_Debug.ShowHeaders
            Get
                Return Panel.ShowHeaders
            End Get
        End Property

        Public ReadOnly Property ShowRowHeaders As Boolean Implements IPanel_Debug.ShowRowHeaders
            Get
                Return Panel.ShowRowHeaders
            End Get
        End Property

        Public ReadOnly Property AdjustWidth As Boolean Implements IPanel_Debug.AdjustWidth
            Get
                Return Panel.AdjustWidth
            End Get
        End Property

        Public ReadOnly Property ShowSearchPanel As Boolean Implements IPanel_Debug.ShowSearchPanel
            Get
                Return Panel.ShowSearchPanel
            End Get
        End Property

        Public ReadOnly Property AllowHorizontalNavigation As Boolean Implements IPanel_Debug.AllowHorizontalNavigation
            Get
                Return Panel.AllowHorizontalNavigation
            End Get
        End Property

        Public ReadOnly Property AllowVerticalNavigation As Boolean Implements IPanel_Debug.AllowVerticalNavigation
            Get
                Return Panel.AllowVerticalNavigation
            End Get
        End Property

        Public ReadOnly Property ArgumentsSwapped As Boolean Implements IPanel_Debug.ArgumentsSwapped
            Get
                Return Panel.ArgumentsSwapped
            End Get
        End Property

        Public ReadOnly Property ShowLabels As Boolean Implements IPanel_Debug.ShowLabels
            Get
                Return Panel.ShowLabels
            End Get
        End Property

        Public ReadOnly Property ShowLegend As Boolean Implements IPanel_Debug.ShowLegend
            Get
                Return Panel.ShowLegend
            End Get
        End Property

        Public ReadOnly Property AnimateChart As Boolean Implements IPanel_Debug.AnimateChart
            Get
                Return Panel.AnimateChart
            End Get
        End Property

        Public ReadOnly Property ShowMarkers As Boolean Implements IPanel_Debug.ShowMarkers
            Get
                Return Panel.ShowMarkers
            End Get
        End Property

        Public ReadOnly Property ShowCrosshairLines As Boolean Implements IPanel_Debug.ShowCrosshairLines
            Get
                Return Panel.ShowCrosshairLines
            End Get
        End Property

        Public ReadOnly Property ChartPalete As ChartPalette Implements IPanel_Debug.ChartPalete
            Get
                Return Panel.ChartPalete
            End Get
        End Property

        Public ReadOnly Property AlwaysShowZero As Boolean Implements IPanel_Debug.AlwaysShowZero
            Get
                Return Panel.AlwaysShowZero
            End Get
        End Property

        Public ReadOnly Property GaugeMaxValue As Double Implements IPanel_Debug.GaugeMaxValue
            Get
                Return Panel.GaugeMaxValue
            End Get
        End Property

        Public ReadOnly Property GaugeMinValue As Double Implements IPanel_Debug.GaugeMinValue
            Get
                Return Panel.GaugeMinValue
            End Get
        End Property

        Public ReadOnly Property GaugeStyleType As GaugeStyleTypes Implements IPanel_Debug.GaugeStyleType
            Get
                Return Panel.GaugeStyleType
            End Get
        End Property

        Public ReadOnly Property GaugeFlipColors As Boolean Implements IPanel_Debug.GaugeFlipColors
            Get
                Return Panel.GaugeFlipColors
            End Get
        End Property

        Public ReadOnly Property MapShowScale As Boolean Implements IPanel_Debug.MapShowScale
            Get
                Return Panel.MapShowScale
            End Get
        End Property

        Public ReadOnly Property MapShowNavigationControls As Boolean Implements IPanel_Debug.MapShowNavigationControls
            Get
                Return Panel.MapShowNavigationControls
            End Get
        End Property

        Public ReadOnly Property MapShowCoordinates As Boolean Implements IPanel_Debug.MapShowCoordinates
            Get
                Return Panel.MapShowCoordinates
            End Get
        End Property

        Public ReadOnly Property MapShapeMaxValue As Double? Implements IPanel_Debug.MapShapeMaxValue
            Get
                Return Panel.MapShapeMaxValue
            End Get
        End Property

        Public ReadOnly Property MapShapeMinValue As Double? Implements IPanel_Debug.MapShapeMinValue
            Get
                Return Panel.MapShapeMinValue
            End Get
        End Property

        Public ReadOnly Property MapShapeNumSteps As Integer Implements IPanel_Debug.MapShapeNumSteps
            Get
                Return Panel.MapShapeNumSteps
            End Get
        End Property

        Public ReadOnly Property MapShapeNumColors As Integer Implements IPanel_Debug.MapShapeNumColors
            Get
                Return Panel.MapShapeNumColors
            End Get
        End Property

        Public ReadOnly Property RangeChartType As RangeChartType Implements IPanel_Debug.RangeChartType
            Get
                Return Panel.RangeChartType
            End Get
        End Property

        Public ReadOnly Property AllowPropagateFilters As Boolean Implements IPanel_Debug.AllowPropagateFilters
            Get
                Return Panel.AllowPropagateFilters
            End Get
        End Property

        Public ReadOnly Property DataInputAllowInsert As Boolean Implements IPanel_Debug.DataInputAllowInsert
            Get
                Return Panel.DataInputAllowInsert
            End Get
        End Property

        Public ReadOnly Property DataInputAllowDelete As Boolean Implements IPanel_Debug.DataInputAllowDelete
            Get
                Return Panel.DataInputAllowDelete
            End Get
        End Property

        Public ReadOnly Property DataInputBussinessActionForRows As String Implements IPanel_Debug.DataInputBussinessActionForRows
            Get
                Return Panel.DataInputBussinessActionForRows
            End Get
        End Property

        Public ReadOnly Property DataInputBussinessActionAtBeginning As String Implements IPanel_Debug.DataInputBussinessActionAtBeginning
            Get
                Return Panel.DataInputBussinessActionAtBeginning
            End Get
        End Property

        Public ReadOnly Property DataInputBussinessActionAtEnd As String Implements IPanel_Debug.DataInputBussinessActionAtEnd
            Get
                Return Panel.DataInputBussinessActionAtEnd
            End Get
        End Property

        Public ReadOnly Property AditionalFilters As List(Of String) Implements IPanel_Debug.AditionalFilters
            Get
                ' Rebuilds the filter list on every read.
                Return Panel.AditionalFilters
            End Get
        End Property

        Public ReadOnly Property SydadexSql As String Implements IPanel_Debug.SydadexSql
            Get
                Return Panel.SydadexSql
            End Get
        End Property

        Public ReadOnly Property SydadexSqlSinGuids As String Implements IPanel_Debug.SydadexSqlSinGuids
            Get
                Return Panel.SydadexSql
            End Get
        End Property

        Public ReadOnly Property TieneSeleccion As Boolean Implements IPanel_Debug.TieneSeleccion
            Get
                Return Panel.TieneSeleccion
            End Get
        End Property

        Public ReadOnly Property ValoresSeleccionados As IEnumerable(Of Object) Implements IPanel_Debug.ValoresSeleccionados
            Get
                Return Panel.ValoresSeleccionados
            End Get
        End Property

        Public ReadOnly Property TimestampSeleccion As Date Implements IPanel_Debug.TimestampSeleccion
            Get
                Return Panel.TimestampSeleccion
            End Get
        End Property

        Public ReadOnly Property Caducado As Boolean Implements IPanel_Debug.Caducado
            Get
                ' Exposes Expired under this name.
                Return Panel.Expired
            End Get
        End Property

        Public ReadOnly Property TieneQueEjecutarse As Boolean Implements IPanel_Debug.TieneQueEjecutarse
            Get
                Return Panel.TieneQueEjecutarse
            End Get
        End Property

        Public ReadOnly Property ImpideEjecuionEnPanelesDependientes As Boolean Implements IPanel_Debug.ImpideEjecuionEnPanelesDependientes
            Get
                Return Panel.ImpideEjecuionEnPanelesDependientes
            End Get
        End Property

        Public ReadOnly Property PuedeEjecutar As Boolean Implements IPanel_Debug.PuedeEjecutar
            Get
                ' The inverse of IsPendingForPreviousSelection.
                Return Not Panel.IsPendingForPreviousSelection
            End Get
        End Property

    End Class

    ''' <summary>
    ''' Yields those of this panel's enabled predicates that affect the given panel. With OR union
    ''' and two or more enabled predicates, the whole group is yielded only if every predicate
    ''' affects the panel, otherwise nothing is; with three OR predicates of which two affect it,
    ''' none is yielded. With AND union, or a single predicate, each predicate is judged on its own.
    ''' </summary>
    Private Iterator Function PredicatesThatAffects(panel As DataPanel) As IEnumerable(Of PredicateBase)
        If Consulta?.Predicates IsNot Nothing Then
            Dim predicates = Consulta.Predicates.EnabledPredicates
            ' An OR filter narrows as one condition, as its own panel applies it, the other panels that each of its predicates narrows.
            If Consulta.Predicates.UnionType = TiposUnionFiltros.Or AndAlso predicates.Count > 1 Then
                If predicates.All(Function(p) panel.IsAffectedByPanelPredicate(Me, p)) Then Yield Consulta.Predicates
                Return
            End If
            For Each predicate In predicates
                If panel.IsAffectedByPanelPredicate(Me, predicate) Then
                    Yield predicate
                End If
            Next
        End If
    End Function

    ''' <summary>
    ''' Walks the report's panels in order, considering only those on this sheet that propagate
    ''' filters. In full mode a panel affects this one if this one doesn't propagate, or if its
    ''' selection is older: with A selected before B, A affects B but not the reverse. Left-to-right
    ''' mode yields only panels that come before this one in the report.
    ''' </summary>
    Friend Iterator Function PanelsThatSelectionAffectMe() As IEnumerable(Of DataPanel)
        Dim panelActualEncontrado = False
        For Each p In ParentReport.Panels
            If p Is Me Then
                panelActualEncontrado = True
            ElseIf p.Sheet Is Me.Sheet AndAlso p.AllowPropagateFilters Then
                If Sheet.PropagationMode = PropagationMode.Full Then
                    ' A panel p with no selection has a TimestampSeleccion of Date.MaxValue, which
                    ' is never less. Unselected panels therefore only affect this one when this
                    ' panel doesn't propagate filters.
                    If Not AllowPropagateFilters Or p.TimestampSeleccion < TimestampSeleccion Then
                        Yield p
                    End If
                ElseIf Sheet.PropagationMode = PropagationMode.LeftToRight And Not panelActualEncontrado Then
                    Yield p
                End If
            End If
        Next
    End Function

    ''' <summary>
    ''' Yields one predicate per SQL fragment of the selection, each tied to the dashboard so
    ''' parameters resolve; yields nothing when there is no selection.
    ''' </summary>
    Friend Iterator Function SelectionToPredicates() As IEnumerable(Of PredicateSelectedRow)
        If TieneSeleccion Then
            For Each rowSql In Seleccion.SydadexSql
                Yield New PredicateSelectedRow(rowSql, Catalogo) With {.ParameterDependent = Dashboard}
            Next
        End If
    End Function

    ''' <summary>
    ''' Skipped while an upstream selection is missing. A fresh log becomes UltimoLog at once, so
    ''' Estado evaluates against it. DataTable is then emptied, which raises QueryUpdated and resets
    ''' the pivot cache. The query runs on a worker thread except under tests.
    ''' </summary>
    Public Async Sub ExcuteAsync()
        If Not IsPendingForPreviousSelection() Then
            Dim log = New LogQuery
            UltimoLog = log
            DataTable = Nothing
            Dim dt As DataTable = Nothing
            If CurrentDomain.IsTesting Then
                dt = ExecuteQuery(log)
            Else
                Await Task.Run(Sub() dt = ExecuteQuery(log))
            End If
            ' If another run has started in the meantime, UltimoLog is a different log and this
            ' result is dropped, so only the latest run's table is kept. A failed run stores
            ' Nothing, which becomes EmptyDataTable.
            If UltimoLog Is log Then
                DataTable = dt
            End If
        End If
    End Sub

    ''' <summary>
    ''' Members implemented by PanelDebug, one for each panel value it exposes.
    ''' </summary>
    <SDL("PANEL DEBUG")>
    <SerializationPriority(SerializationPriorities.Low)>
    Public Interface IPanel_Debug
        ReadOnly Property Estado As PanelState
        ReadOnly Property Name As String
        ReadOnly Property Query1 As IQuery
        ReadOnly Property Type As PanelType
        ReadOnly Property LockQuery As Boolean
        ReadOnly Property ShowFilters As Boolean
        ReadOnly Property AllowMoveColumns As Boolean
        ReadOnly Property IsSelectionRequired As Boolean
        ReadOnly Property GridFormat As String
        ReadOnly Property DynamicGridFormat As String
        ReadOnly Property AllowPropagateFilters As Boolean
        ReadOnly Property AllowSorting As Boolean
        ReadOnly Property AllowFilterResult As Boolean
        ReadOnly Property TableCellMerge As Boolean
        ReadOnly Property ShowVerticalLines As Boolean
        ReadOnly Property ShowHoritzontalLines As Boolean
        ReadOnly Property ShowZebraStripes As Boolean
        ReadOnly Property ShowGroupbox As Boolean
        ReadOnly Property ShowHeaders As Boolean
        ReadOnly Property ShowRowHeaders As Boolean
        ReadOnly Property AdjustWidth As Boolean
        ReadOnly Property ShowSearchPanel As Boolean
        ReadOnly Property AllowHorizontalNavigation As Boolean
        ReadOnly Property AllowVerticalNavigation As Boolean
        ReadOnly Property ArgumentsSwapped As Boolean
        ReadOnly Property ShowLabels As Boolean
        ReadOnly Property ShowLegend As Boolean
        ReadOnly Property AnimateChart As Boolean
        ReadOnly Property ShowMarkers As Boolean
        ReadOnly Property ShowCrosshairLines As Boolean
        ReadOnly Property ChartPalete As ChartPalette
        ReadOnly Property AlwaysShowZero As Boolean
        ReadOnly Property GaugeMaxValue As Double
        ReadOnly Property GaugeMinValue As Double
        ReadOnly Property GaugeStyleType As GaugeStyleTypes
        ReadOnly Property GaugeFlipColors As Boolean
        ReadOnly Property MapShowScale As Boolean
        ReadOnly Property MapShowNavigationControls As Boolean
        ReadOnly Property MapShowCoordinates As Boolean
        ReadOnly Property MapShapeMaxValue As Double?
        ReadOnly Property MapShapeMinValue As Double?
        ReadOnly Property MapShapeNumSteps As Integer
        ReadOnly Property MapShapeNumColors As Integer
        ReadOnly Property RangeChartType As RangeChartType
        ReadOnly Property DataInputAllowInsert As Boolean
        ReadOnly Property DataInputAllowDelete As Boolean
        ReadOnly Property DataInputBussinessActionForRows As String
        ReadOnly Property DataInputBussinessActionAtBeginning As String
        ReadOnly Property DataInputBussinessActionAtEnd As String
        ReadOnly Property TextoError As String
        ReadOnly Property TextoAdvertencia As String
        ReadOnly Property TextoErrorTablas As String
        ReadOnly Property TieneErrorOAdvertencia As Boolean
        ReadOnly Property ConsultaBienDefinida As Boolean
        ReadOnly Property TieneSheet As Boolean
        ReadOnly Property SheetEsVisible As Boolean
        ReadOnly Property TieneReport As Boolean
        ReadOnly Property PanelesDeLosQueDepende As IEnumerable(Of DataPanel.IPanel_Debug)
        ReadOnly Property AditionalFilters As List(Of String)
        ReadOnly Property SydadexSql As String
        ReadOnly Property SydadexSqlSinGuids As String
        ReadOnly Property TieneSeleccion As Boolean
        ReadOnly Property ValoresSeleccionados As IEnumerable(Of Object)
        ReadOnly Property TimestampSeleccion As Date
        ReadOnly Property Caducado As Boolean
        ReadOnly Property TieneQueEjecutarse As Boolean
        ReadOnly Property ImpideEjecuionEnPanelesDependientes As Boolean
        ReadOnly Property PuedeEjecutar As Boolean
    End Interface

End Class
