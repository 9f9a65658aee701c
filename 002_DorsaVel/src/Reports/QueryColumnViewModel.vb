' Wraps one QueryColumn model for WPF binding and for the grid and chart context menus. Most
' properties read straight through to the column, and setters write to it and then raise change
' notifications for every dependent property. The constructor builds the commands and subscribes
' to column, catalog-language and panel events, and Dispose removes the same handlers. Helper
' methods add derived calculated columns by writing expression text such as pct, rank or
' runningsum and appending a new column to the collection. BeginUpdate and EndUpdate bracket edits
' made through dialogs, so that a change of only the measure flag is reported to the other view
' models. CellStyle builds a grid cell style and caches it by a serialized font and background
' key.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Data
Imports System.Windows.Documents
Imports System.Windows.Media
Imports System.Windows.Media.Animation
Imports ValmeZo
Imports ValmeZo.Language
Imports ValmeZo.Model
Imports Sydadex.Sql
Imports DorsaVel.Converters
Imports DorsaVel.Paneles
Imports DevExpress.Xpf.Bars
Imports DevExpress.Xpf.Editors.Settings
Imports DevExpress.Xpf.Grid
Imports DevExpress.Xpf.Grid.Themes

Namespace Reports
''' <summary>
''' One view model per QueryColumn, reached through Model and exposed as Column. Sibling columns,
''' the query and the panel are all reached through that column.
''' </summary>
Public Class QueryColumnViewModel
    Inherits ViewModelBase(Of QueryColumn)

#Region "Fields"
    ''' <summary>
    ''' Label passed to LogTime.Log in the constructor, so the time spent subscribing the event
    ''' handlers is logged under "New QueryColumnViewModel".
    ''' </summary>
    Friend Shared ReadOnly NewQueryColumnLogName As String = String.Format("New {0}", GetType(QueryColumnViewModel).Name)
    ''' <summary>
    ''' True only between BeginUpdate and EndUpdate, and read through IsBeingUpdated.
    ''' </summary>
    Private _IsBeingUpdated As Boolean
    ''' <summary>
    ''' Internal alias returned by the last read of AliasInterno. It stays Nothing until the first
    ''' read, so the first read never triggers the collection-wide notification.
    ''' </summary>
    Private _LastAliasInterno As String
    ''' <summary>
    ''' Memo key that the cached _CellStyle was built from, so CellStyle can tell when it must
    ''' rebuild.
    ''' </summary>
    Private _LastCellStyleString As String

    ''' <summary>
    ''' Style last built by CellStyle. It is Nothing when neither a background nor font properties
    ''' apply.
    ''' </summary>
    Private _CellStyle As Style
#End Region

#Region "Commands"
    ''' <summary>
    ''' A single shared instance serves every column. Its parameter is the cell editor settings,
    ''' whose DataContext identifies the column view model.
    ''' </summary>
    Private Shared _AbrirDataInputWindowCommand As New Comando(Sub(editor) AbrirDataInputWindow(editor))
    Public ReadOnly PropiedadesColumnaCommand As Comando
    Public ReadOnly PropiedadesFiltroColumnaCommand As Comando
    Public ReadOnly CreateFinalFilterCommand As Comando
    Public ReadOnly AgregarColumnaCalculadaCommand As Comando
    Public ReadOnly SustituirCommand As Comando
    Public ReadOnly AgregarCommand As Comando
    Public ReadOnly ReplaceByCalculationCommand As Comando

    Public ReadOnly LocalizeBusinessItemOnCatalogCommand As Comando
    Public ReadOnly OpenDocumentationCommand As Comando
    Public ReadOnly FormatoCommand As Comando
    Public ReadOnly AlignmentCommand As Comando
    Public ReadOnly EliminarColumnaCommand As Comando
    Public ReadOnly HideCommand As Comando
    Public ReadOnly ShowCommand As Comando
    Public ReadOnly BundleCommand As Comando
    Public ReadOnly BundleModeCommand As Comando
    Public ReadOnly OrdenarColumnaCommand As Comando
    Public ReadOnly ActivarColumnaCommand As Comando
    Public ReadOnly DesactivarColumnaCommand As Comando
    Public ReadOnly PorcentajeTotalCommand As Comando
#End Region

#Region "Views and popups items"
    ''' <summary>
    ''' Cached context-menu items keyed by the view instance they were built for.
    ''' GetOrCreatePopupItems keeps at most one entry per view runtime type.
    ''' </summary>
    Private ReadOnly PopupsItemsForViews As New Dictionary(Of DependencyObject, IEnumerable(Of BarItem))
#End Region

#Region "Trakit de última actualització del ViewModel"
    ''' <summary>
    ''' Snapshot taken by BeginUpdate and compared by EndUpdate, to detect an update that changed
    ''' only whether the column is a measure.
    ''' </summary>
    Private _PreviousUpdateIsMeasure As Boolean
    Private _PreviousUpdateSydadexSql As String
    Private _PreviousUpdateAlias As String
#End Region

#Region "Constructors"
    Public Sub New(columna As QueryColumn)
        MyBase.New(columna)

        ' Commands that open editing dialogs are gated on IsEditAllowed, so they are disabled on a
        ' read-only dashboard. Most of the other commands are gated on the query not being
        ' blocked.
        PropiedadesColumnaCommand = New Comando(Literals.Properties,
                                                Sub() OpenColumnProperties(VistasPropiedadesColumna.General),
                                                Function() IsEditAllowed())

        PropiedadesFiltroColumnaCommand = New Comando(Literals.ColumnFilter,
                                                      Sub() PropiedadesFiltroColumna(),
                                                      Function() IsEditAllowed())

        CreateFinalFilterCommand = New Comando(Literals.CreateFinalFilter,
                                               Sub() CreateFinalFilter(),
                                               Function() IsEditAllowed())

        AgregarColumnaCalculadaCommand = New Comando(Literals.AddCalculatedColumnElipsis,
                                                     Sub() NewCalculatedColumn(),
                                                     Function() IsEditAllowed())

        ' Execute receives the business item picked in a BarSubItemIObjetoContainer submenu and
        ' replaces this column's object with it. AgregarCommand below adds the item instead.
        SustituirCommand = New Comando(Sub(o) Column.SustituirObjeto(CType(o, ICommonBusinessItem)),
                                       Function() Not IsQueryBlocked())

        AgregarCommand = New Comando(Sub(o) Column.AgregarObjeto(CType(o, ICommonBusinessItem)),
                                     Function() Not IsQueryBlocked())

        ' A submenu command whose children are the sequence from ReplaceWithCalculationCommands.
        ReplaceByCalculationCommand = New Comando(Literals.ReplaceByCalculation, ReplaceWithCalculationCommands())

        ' The parameter is the view that CreateLocalizeBusinessItemOnCatalogBarItem sets. The
        ' command is enabled only for business-item columns whose view has an
        ' IControlWithCatalogView ancestor in the visual tree.
        LocalizeBusinessItemOnCatalogCommand = New Comando(Literals.LocateInCatalog,
                                      Sub(view) Expression.LocalizeBusinessItemOnCatalog(CType(view, DependencyObject)),
                                      Function(view As DependencyObject) Column.IsBusinessItem() AndAlso view.VisualTreeAncestor(Of IControlWithCatalogView)() IsNot Nothing)

        ' Enabled only when the column's business item reports that it has documentation. The item
        ' is cast to IDocumentable for this check.
        OpenDocumentationCommand = New Comando(Literals.ShowDocumentation,
                                      Sub() Column.BusinessItem().OpenItemDocumentation(),
                                      Function() Column.IsBusinessItem() AndAlso CType(Column.BusinessItem(), IDocumentable).IsDocumented()) With {.Icono = Recursos.BitmapImage("/Resources/img/16x16/about.png")}

        FormatoCommand = New Comando(Literals.Format,
                                     Sub() OpenColumnProperties(VistasPropiedadesColumna.Format),
                                     Function() Not IsQueryBlocked())

        ' One child command per Alignment enum value. Its first lambda reports whether that value
        ' is the current alignment. Setting goes through the Alignment property, so
        ' ActualAlignment is also notified.
        AlignmentCommand = New Comando(Literals.Alignment, From align In EnumItem(Of Alignment).GetValues() Select New Comando(align.Display,
                                            Function() Alignment = align.Value,
                                            Sub() Me.Alignment = align.Value,
                                            Nothing))

        EliminarColumnaCommand = New Comando(Literals.DeleteColumn,
                                                   Sub() Column.Eliminar(),
                                                   Function() Not IsQueryBlocked()) With {.Icono = Recursos.BitmapImage("/Resources/img/16x16/delete2.png")}

        ' The last visible column cannot be hidden. For example, with a single visible column the
        ' count is 1, which is not greater than 1, so Hide is disabled.
        HideCommand = New Comando(Literals.Hide,
                                  Sub() Visible = False,
                                  Function() Visible AndAlso Columns.Where(Function(col) col.Visible).Count > 1)

        ShowCommand = New Comando(Literals.Display, Sub() Visible = True, Function() Not Visible)

        ' Bundle and BundleModeCommand test opposite states of Query.HasBundledColumnsHidden. When
        ' the query is not blocked, exactly one of them is enabled.
        BundleCommand = New Comando(Literals.Bundle,
                                 Sub() SetBundleType(BundleType.Hide),
                                 Function() Not IsQueryBlocked() AndAlso Not Query.HasBundledColumnsHidden)

        ' In this overload the enable function comes before the child command sequence built by
        ' BundleModeCommands.
        BundleModeCommand = New Comando(Literals.Bundled,
                                 Function() Not IsQueryBlocked() AndAlso Query.HasBundledColumnsHidden,
                                 BundleModeCommands())

        ' Always enabled. Ordenar itself returns early when the panel disallows sorting.
        OrdenarColumnaCommand = New Comando(Literals.Sort, Sub() Ordenar(), Nothing)
        ActivarColumnaCommand = New Comando(Literals.Enable, Sub() IsEnabled = True, Function() Not IsEnabled)
        DesactivarColumnaCommand = New Comando(Literals.Disable, Sub() IsEnabled = False, Function() IsEnabled)
        ' Percentage of total is offered only for measure columns on an unblocked query.
        PorcentajeTotalCommand = New Comando(Literals.PercentageOfTheTotal, Sub() NewColumnTotalPercentage(), Function() Column IsNot Nothing AndAlso Column.EsIndicador AndAlso Not IsQueryBlocked())

        ' Dispose must remove each handler added here. The panel handler is added only if the
        ' column already has a panel at construction, and Dispose checks the same condition before
        ' removing it.
        LogTime.Log(NewQueryColumnLogName, Sub()
                                               AddHandler Column.RequestUpdateEvent, AddressOf OnColumnaSolicitudActualizar
                                               AddHandler ExtensionesDeCatalogos.CatalogSelectedLanguageChanged, AddressOf OnCatalogSelectedLanguageChanged
                                               If HayReferenciaAPanel() Then AddHandler Query.Panel.QueryUpdated, AddressOf OnPanelQueryUpdated
                                           End Sub)
    End Sub

    ''' <summary>
    ''' Reacts only when the column uses an automatic alias and the changed catalog is the column's
    ''' own. Forgetting the cached automatic name lets the next Alias read rebuild it in the new
    ''' language.
    ''' </summary>
    Private Sub OnCatalogSelectedLanguageChanged(cat As ICommonCatalog, newLanguage As Languages)
        If Not (Column.AutomaticAlias AndAlso cat Is Column.Catalog) Then Exit Sub
        Column.ForgetNombreAutomatico()
        RaisePropertyChanged(NameOf(QueryColumnViewModel.Alias))
    End Sub
#End Region

#Region "Public methods"
    ''' <summary>
    ''' Refreshes the alias only when it is automatic, and always refreshes the format, hyperlink
    ''' and numeric-type bindings.
    ''' </summary>
    Public Sub OnReportUpdateRequested()
        If Column.AutomaticAlias Then
            Column.ForgetNombreAutomatico()
            RaisePropertyChanged(NameOf([Alias]))
        End If
        RaisePropertyChanged(NameOf(StringFormat))
        RaisePropertyChanged(NameOf(HyperlinkMode))
        RaisePropertyChanged(NameOf(IsNumericDataType))
    End Sub

    Private Sub OnColumnaSolicitudActualizar(sender As Object, e As EventArgs)
        ' A Nothing property name tells WPF that every property of this view model may have
        ' changed.
        RaisePropertyChanged(Nothing)
    End Sub

    Private Sub OnPanelQueryUpdated(sender As Object, e As EventArgs)
        ' Only columns edited through a list-of-values combobox depend on the panel's query, so
        ' only they rebind ListaValores.
        If DataInputType = ColumnDataInputType.LovCombobox Then RaisePropertyChanged(NameOf(ListaValores))
    End Sub

    ''' <summary>
    ''' CellStyle is derived from FontProperties, so both are raised together.
    ''' </summary>
    Public Sub RaiseFontPropertiesChanged()
        RaisePropertyChanged(NameOf(QueryColumnViewModel.FontProperties))
        RaisePropertyChanged(NameOf(QueryColumnViewModel.CellStyle))
    End Sub

    ''' <summary>
    ''' Called by the DataInputType setter and available to callers that change the data-input
    ''' settings elsewhere.
    ''' </summary>
    Public Sub RaiseDataImputPropertiesHaveChanged()
        RaisePropertyChanged(NameOf(DataInputType))
        RaisePropertyChanged(NameOf(EsColumnaDataInput))
    End Sub
#End Region

#Region "Column"
    Public ReadOnly Property Column As QueryColumn
        Get
            Return Model
        End Get
    End Property
#End Region

#Region "Public properties"
    ''' <summary>
    ''' Sibling columns come from the model's own collection, and Query is reached through that
    ''' collection.
    ''' </summary>
    Public Function Columns() As QueryColumnCollection
        Return Column.Columns
    End Function

    Public Function Query() As Query
        Return Columns().Query
    End Function

    Private Function Panel() As DataPanel
        Return Column.Panel
    End Function

    ''' <summary>
    ''' A column without a panel still works, but panel-dependent checks such as read-only and
    ''' sorting fall back to permissive values.
    ''' </summary>
    Private Function HayReferenciaAPanel() As Boolean
        Return Panel() IsNot Nothing
    End Function

    ''' <summary>
    ''' Read-only only when a panel exists and its dashboard is read-only.
    ''' </summary>
    Private Function IsReadOnlyReport() As Boolean
        Return HayReferenciaAPanel() AndAlso Panel.Dashboard.IsReadOnly
    End Function

    Friend Function IsQueryBlocked() As Boolean
        Return Column.ConsultaBloqueada()
    End Function

    ''' <summary>
    ''' Sorting is allowed when there is no panel, otherwise when the panel allows it. Subclasses
    ''' may override this.
    ''' </summary>
    Protected Overridable Function IsReorderAllowed() As Boolean
        Return Not HayReferenciaAPanel() OrElse Panel.AllowSorting
    End Function

    ''' <summary>
    ''' Subclasses may restrict editing further than the read-only dashboard check.
    ''' </summary>
    Protected Overridable Function IsEditAllowed() As Boolean
        Return Not IsReadOnlyReport()
    End Function

    Public ReadOnly Property IsBeingUpdated As Boolean
        Get
            Return _IsBeingUpdated
        End Get
    End Property

    ''' <summary>
    ''' Position of this column in the multi-column sort. Desordenar sets -1 to mean not sorted.
    ''' </summary>
    Public Property Orden As Integer
        Get
            Return Column.Orden
        End Get
        Set
            Column.Orden = Value
            RaisePropertyChanged(NameOf(Orden))
        End Set
    End Property

    Public Property ModoOrden As OrderMode
        Get
            Return Column.ModoOrden
        End Get
        Set
            Column.ModoOrden = Value
            RaisePropertyChanged(NameOf(ModoOrden))
        End Set
    End Property

    ''' <summary>
    ''' Visibility feeds IsUsable, so both are raised.
    ''' </summary>
    Public Property Visible As Boolean
        Get
            Return Column.Visible
        End Get
        Set
            Column.Visible = Value
            RaisePropertyChanged(NameOf(Visible))
            RaisePropertyChanged(NameOf(IsUsable))
        End Set
    End Property

    ''' <summary>
    ''' The enabled state also feeds IsUsable, so both are raised.
    ''' </summary>
    Public Property IsEnabled As Boolean
        Get
            Return Column.IsEnabled
        End Get
        Set
            Column.IsEnabled = Value
            RaisePropertyChanged(NameOf(IsEnabled))
            RaisePropertyChanged(NameOf(IsUsable))
        End Set
    End Property

    Public ReadOnly Property IsUsable As Boolean
        Get
            Return Column.IsUsable
        End Get
    End Property

    Public ReadOnly Property Expression As ExpressionFilterable
        Get
            Return Column.SydadexExpression
        End Get
    End Property

    Public Property StringFormat As String
        Get
            Return Column.StringFormat
        End Get
        Set

        End Set
    End Property

    Public ReadOnly Property ConditionalFormatting As String
        Get
            Return Column.ConditionalFormatting
        End Get
    End Property

    Public Property Format As IFormat
        Get
            Return Column.Format
        End Get
        Set(value As IFormat)
            ' StringFormat, IsImage and IsHyperLink are derived from the format, so they are
            ' raised after assignment.
            Column.Format = value
            RaisePropertyChanged(NameOf(StringFormat))
            RaisePropertyChanged(NameOf(IsImage))
            RaisePropertyChanged(NameOf(IsHyperLink))
        End Set
    End Property

    Public Property IsImage As Boolean
        Get
            Return Column.IsImage
        End Get
        Set
        End Set
    End Property

    Public Property IsHyperLink As Boolean
        Get
            Return Column.IsHyperLink
        End Get
        Set
        End Set
    End Property

    Public Property IsDuration As Boolean
        Get
            ' True only when StringFormat equals this exact day, hour, minute and second format
            ' string.
            Return "d'.'hh':'mm':'ss".Equals(StringFormat)
        End Get
        Set
        End Set
    End Property

    Public ReadOnly Property EsIndicador As Boolean
        Get
            Return Column.EsIndicador
        End Get
    End Property

    Public ReadOnly Property ActualAlignment As Alignment
        Get
            Return Column.ActualAlignment
        End Get
    End Property

    Public ReadOnly Property IsCalculated As Boolean
        Get
            Return Column.EsCalculoFinal
        End Get
    End Property

    ''' <summary>
    ''' Te true si la columna és mesura no calculada (serà importada directament de la taula de FACTS).
    ''' </summary>
    Public ReadOnly Property IsMeasureNotCalculated As Boolean
        Get
            Return EsIndicador AndAlso IsCalculated = False
        End Get
    End Property

    Public ReadOnly Property Icono As Media.Imaging.BitmapImage
        Get
            ' Returns Nothing when the column has no expression.
            Dim exp = Column.SydadexExpression
            If exp Is Nothing Then Return Nothing
            Return exp.Icon
        End Get
    End Property

    Public ReadOnly Property ToolTip As String
        Get
            ' The null-conditional operators return Nothing when the expression or its business
            ' item is missing.
            Return CType(Column.SydadexExpression, SydadexExpression)?.BusinessItem?.Description
        End Get
    End Property

    Public ReadOnly Property IsNumericDataType As Boolean
        Get
            ' Drives which numeric-only options the bindings show. OnReportUpdateRequested
            ' re-raises it.
            Return Column.DataType().IsNumericType
        End Get
    End Property

    Public ReadOnly Property ActualAggregationFunction As AggregationTypes
        Get
            Return Column.ActualAggregationFunction
        End Get
    End Property

    Public ReadOnly Property ListaValores As List(Of Object)
        Get
            ' The list of values offered by LOV data-input editors. OnPanelQueryUpdated re-raises
            ' it for combobox columns.
            Return Column.ListOfValues
        End Get
    End Property

    Public ReadOnly Property AliasInterno As String
        Get
            ' Reading this has a side effect. When the value differs from the previous read, for
            ' example "A" before and "B" now, every column view model in the collection is asked
            ' to re-notify AliasInterno. On the first read, only the value is recorded.
            Dim aliasI = Column.AliasInterno
            If _LastAliasInterno IsNot Nothing AndAlso _LastAliasInterno <> aliasI Then Columns.ViewModels.NotifyColumnViewModelsAliasInternoMightHaveChanged()
            _LastAliasInterno = aliasI
            Return aliasI
        End Get
    End Property

    Public ReadOnly Property HyperlinkColumnAlias As String
        Get
            Return Column.HyperlinkColumnAlias
        End Get
    End Property

    Public ReadOnly Property HasHyperlinkFieldDefined As Boolean
        Get
            Return Column.HasHyperlinkFieldDefined
        End Get
    End Property

    Public ReadOnly Property HyperlinkMode As HyperlinkMode
        Get
            ' HyperlinkMode.None is returned when the expression has no business item.
            Return If(CType(Column.SydadexExpression, SydadexExpression).BusinessItem IsNot Nothing, CType(Column.SydadexExpression, SydadexExpression).BusinessItem.HyperlinkMode, HyperlinkMode.None)
        End Get
    End Property

    Public ReadOnly Property AutomaticAlias As Boolean
        Get
            Return Column.AutomaticAlias
        End Get
    End Property

    Public Property [Alias] As String
        Get
            Return Column.Alias
        End Get
        Set
            ' The internal alias, the automatic-alias flag and the tooltip all depend on the
            ' alias, so each is raised.
            Column.Alias = Value
            RaisePropertyChanged(NameOf([Alias]))
            RaisePropertyChanged(NameOf(AliasInterno))
            RaisePropertyChanged(NameOf(AutomaticAlias))
            RaisePropertyChanged(NameOf(ToolTip))
        End Set
    End Property

    Public ReadOnly Property VisibleIndexCalculated As Integer
        Get
            ' Visible columns report their position among visible columns only, and hidden ones
            ' report their position in the full collection. For example, a visible third column
            ' after one hidden column reports 1.
            If Visible Then Return Columns.ColumnasVisibles.ToList.IndexOf(Column)
            Return Columns.IndexOf(Column)
        End Get
    End Property

    Public ReadOnly Property BackgroundColor As Color?
        Get
            ' Converts the model colour to a WPF colour. It is Nothing when no background is set.
            Return Column.BackgroundColor?.ToMediaColor
        End Get
    End Property

    Public Overridable ReadOnly Property FontProperties As IFontProperties
        Get
            ' Fonts are combined in the order dashboard, then panel, then column. Any level may be
            ' missing because of the null-conditional reads. Subclasses may override this.
            Dim doFont = Panel()?.Dashboard?.FontProperties
            Dim panelFont = Panel()?.FontProperties
            Dim columnFont = Column?.FontProperties
            Return doFont.Combine(panelFont).Combine(columnFont)
        End Get
    End Property

    Public ReadOnly Property TextDecorations As TextDecorationCollection
        Get
            ' Builds a new collection from the combined font's decorations on each read, or
            ' returns Nothing when there are none.
            Return If(FontProperties?.TextDecorations IsNot Nothing, New TextDecorationCollection(FontProperties.TextDecorations), Nothing)
        End Get
    End Property

    Public ReadOnly Property CellDoubleClickAction As CellDoubleClickAction
        Get
            Return Column.CellDoubleClickAction
        End Get
    End Property

    Public Property ShowHyperlink As Boolean
        Get
            Return Column.ShowHyperlink
        End Get
        Set
        End Set
    End Property

    Public ReadOnly Property CellStyle As Style
        Get
            ' From https://supportcenter.devexpress.com/ticket/details/q634549/custom-foreground-color-is-not-applied-by-the-conditional-formatting-to-the-grid
            Dim newString = GetCurrentCellStyleMemorizationString()
            If _LastCellStyleString Is Nothing OrElse _LastCellStyleString <> newString Then
                Dim setters As New List(Of Setter)
                If BackgroundColor.HasValue Then
                    setters.Add(New Setter(LightweightCellEditor.BackgroundProperty, New SolidColorBrush(BackgroundColor.Value)))
                End If
                If FontProperties IsNot Nothing Then setters.AddRange(FontProperties.CreateSetterList(LightweightCellEditorBase.FontFamilyProperty, LightweightCellEditorBase.FontSizeProperty, TextElement.FontStyleProperty, TextElement.FontWeightProperty, LightweightCellEditorBase.ForegroundProperty))
                If FontProperties IsNot Nothing AndAlso FontProperties.TextDecorations IsNot Nothing Then setters.Add(NewTextDecorationsSetter())
                If setters.Count > 0 Then
                    ' Based on the theme's lightweight cell style, so the added setters layer over
                    ' the theme instead of replacing it. The base is Nothing when there is no
                    ' current Application.
                    Dim newStyle = New Style(targetType:=GetType(LightweightCellEditor), basedOn:=DirectCast(Application.Current?.FindResource(New GridRowThemeKeyExtension() With {.ResourceKey = GridRowThemeKeys.LightweightCellStyle, .IsThemeIndependent = True}), Style))
                    setters.ForEach(Sub(setter) newStyle.Setters.Add(setter))
                    _CellStyle = newStyle
                Else
                    _CellStyle = Nothing
                End If
            End If
            ' Recorded on every read, including reads that reused the cache.
            _LastCellStyleString = newString
            Return _CellStyle
        End Get
    End Property

    ''' <summary>
    ''' Wraps an implicit TextBlock style in a resource dictionary and applies it through the
    ''' attached Resources property. Its DataTrigger binds through the nearest LightweightCellEditor
    ''' ancestor to Column.DataContext.TextDecorations. When the NullToBooleanConverter yields True,
    ''' this column's decorations are applied. On exit, an empty collection is applied.
    ''' </summary>
    Private Function NewTextDecorationsSetter() As Setter
        Dim resources = New ResourceDictionary()
        Dim newStyle = New Style(targetType:=GetType(TextBlock))
        Dim trigger = New DataTrigger() With {
            .Binding = New Binding($"{NameOf(Column)}.{NameOf(FrameworkContentElement.DataContext)}.{NameOf(TextDecorations)}") With {
                .RelativeSource = New RelativeSource(RelativeSourceMode.FindAncestor, GetType(LightweightCellEditor), 1),
                .Converter = ConverterHandlerExtension.GetValueConverter(Of NullToBooleanConverter)()
            },
            .Value = True
        }
        ' The decorations placed in the enter action are captured when the style is built, and
        ' reach the cell only through a rebuild of CellStyle.
        trigger.EnterActions.Add(NewTextDecorationStoryBoard(TextDecorations))
        trigger.ExitActions.Add(NewTextDecorationStoryBoard(New TextDecorationCollection()))
        newStyle.Triggers.Add(trigger)
        resources.Add(GetType(TextBlock), newStyle)
        Return New Setter(Wpf.Behaviors.ResourcesAttachedProperty.ResourcesProperty, resources)
    End Function

    ''' <summary>
    ''' A storyboard with a single discrete key frame at time zero and zero duration sets
    ''' TextBlock.TextDecorations at once. This lets trigger enter and exit actions assign the
    ''' value.
    ''' </summary>
    Private Function NewTextDecorationStoryBoard(value As TextDecorationCollection) As BeginStoryboard
        Dim beginBoard = New BeginStoryboard()
        Dim board = New Storyboard()
        Dim animation = New ObjectAnimationUsingKeyFrames()
        Storyboard.SetTargetProperty(animation, New PropertyPath($"({NameOf(TextBlock)}.{NameOf(TextBlock.TextDecorations)})"))
        animation.Duration = New Duration(New TimeSpan(0))
        animation.KeyFrames.Add(New DiscreteObjectKeyFrame(value, KeyTime.FromTimeSpan(New TimeSpan(0))))
        board.Children.Add(animation)
        beginBoard.Storyboard = board
        Return beginBoard
    End Function

    Private Function GetCurrentCellStyleMemorizationString() As Object
        ' Memo key for CellStyle, built from the serialized combined font followed by the
        ' serialized background. A missing part contributes nothing to the string.
        Return $"{FontProperties?.SydadexSerialize}{BackgroundColor?.SydadexSerialize}"
    End Function

    ''' <summary>
    ''' Called through the collection when another column's AliasInterno read detects a change.
    ''' </summary>
    Friend Sub NotifyAliasInternoMightHaveChanged()
        RaisePropertyChanged(NameOf(AliasInterno))
    End Sub

    Public ReadOnly Property IsHierarchyLevel As Boolean
        Get
            Return Column.IsHierarchyLevel
        End Get
    End Property

    Public ReadOnly Property CanUseItAsHierarchyLevel As Boolean
        Get
            ' A hierarchy level can be used only when the column is also usable, meaning visible
            ' and enabled.
            Return IsUsable AndAlso IsHierarchyLevel
        End Get
    End Property

    Public Property ChartShowOnSecondaryAxis As Boolean
        Get
            Return Column.ChartShowOnSecondaryAxis
        End Get
        Set
            Column.ChartShowOnSecondaryAxis = Value
            RaisePropertyChanged(NameOf(ChartShowOnSecondaryAxis))
        End Set
    End Property

    Public Property ChartSerieType As PanelType
        Get
            Return Column.ChartSerieType
        End Get
        Set
            Column.ChartSerieType = Value
            RaisePropertyChanged(NameOf(ChartSerieType))
        End Set
    End Property

    Public ReadOnly Property EsColumnaDataInput As Boolean
        Get
            Return Column.EsColumnaDataInput
        End Get
    End Property

    Public Property DataInputType As ColumnDataInputType
        Get
            Return Column.DataInputType
        End Get
        Set(value As ColumnDataInputType)
            Column.DataInputType = value
            ' Raises both DataInputType and EsColumnaDataInput, because the second depends on the
            ' first.
            RaiseDataImputPropertiesHaveChanged()
        End Set
    End Property

    Public Property Alignment As Alignment
        Get
            Return Column.Alignment
        End Get
        Set
            ' The effective alignment depends on the stored one, so ActualAlignment is raised too.
            Column.Alignment = Value
            RaisePropertyChanged(NameOf(Alignment))
            RaisePropertyChanged(NameOf(ActualAlignment))
        End Set
    End Property
#End Region

#Region "Commands"
    Public Shared ReadOnly Property AbrirDataInputWindowCommand As Comando
        Get
            Return _AbrirDataInputWindowCommand
        End Get
    End Property

    Private Shared Sub AbrirDataInputWindow(editor As BaseEditSettings)
        ' Expects the editor's DataContext to be the column view model and its Parent to be a
        ' SydadexGridColumn, whose View supplies the active editor.
        Dim vm = CType(editor.DataContext, QueryColumnViewModel)
        Dim view = CType(editor.Parent, SydadexGridColumn).View
        If vm.DataInputType = ColumnDataInputType.LovWindow Then
            ' The selection panel opens with the current cell value preselected. The cell is
            ' written only when the chosen value differs from that value.
            Dim value = PanelSeleccionObjeto.SelectSingleResultOrDefaultSelected(New PanelSeleccionObjetoOptions(Of Object)(vm.ListaValores) With {.SelectedItem = view.ActiveEditor.EditValue})
            If Not SydadexConvert.IsEqual(value, view.ActiveEditor.EditValue) Then
                ' ShowEditor comes first so that ActiveEditor exists before EditValue is assigned.
                view.ShowEditor()
                view.ActiveEditor.EditValue = value
            End If
        ElseIf vm.DataInputType = ColumnDataInputType.SqlWindow Then
            ' Runs the column's values SQL against the catalog's active data source. Nothing means
            ' the window was cancelled, and otherwise the first element of the returned row
            ' becomes the cell value.
            Dim value = PanelValores.Mostrar(vm.Query.Catalog.ActiveDataSource, vm.Column.ValuesSql.SQL)
            If value Is Nothing Then Exit Sub
            view.ShowEditor()
            view.ActiveEditor.EditValue = value.Item(0)
        End If
    End Sub

    ''' <summary>
    ''' Returns True only when the properties window reports acceptance. EndUpdate runs in both
    ''' cases, so the update flag is always cleared, and only an accepted change re-notifies the
    ''' bindings.
    ''' </summary>
    Public Function OpenColumnProperties(view As VistasPropiedadesColumna) As Boolean
        BeginUpdate()
        Dim result = False
        If VentanaBase.MostrarVentana(New PanelColumnProperties(Column, Column.Columns.Query, view)) Then
            result = True
        End If
        EndUpdate(result)
        Return result
    End Function

    Private Sub PropiedadesFiltroColumna()
        ' Nothing is refreshed when the filter dialog returns False.
        If PanelPropiedadesFiltro.AbrirModificarFiltroColumna(Expression) = False Then Exit Sub
        Column.NotifySomePropertiesMightHaveChanges()
        RaisePropertyChanged(Nothing)
    End Sub

    Private Sub CreateFinalFilter()
        ' Opens the final-filter panel with text built from the Equals operator pattern. The left
        ' side is this column's internal alias after EncorchetaSiToca, and the right side is an
        ' empty string for the user to complete.
        PanelFinalFilter.Show(Query, String.Format(OperatorType.Equals.Pattern, AliasInterno.EncorchetaSiToca, String.Empty))
    End Sub

    Private Sub NewCalculatedColumn()
        ' NuevaColumnaCalculada returns Nothing when no column was created, and otherwise the new
        ' column is inserted relative to this one through InsertColumna.
        Dim c = MetodosColumnas.NuevaColumnaCalculada(Column.Columns.Query)
        If c Is Nothing Then Exit Sub
        Column.Columns.InsertColumna(Column, c)
    End Sub

    Private Sub NewColumnTotalPercentage()
        ' Builds pct(X), where X is this column's internal alias after EncorchetaSiToca. The new
        ' column gets a two-decimal percentage format, Max aggregation and an alias made from the
        ' PercentageParameter literal, and is appended to the collection.
        Dim c = Query.NewColumn
        c.Alias = String.Format(Literals.PercentageParameter, Me.Alias)
        Dim formula = String.Format("pct({0})", AliasInterno.EncorchetaSiToca)
        CType(c.SydadexExpression, SydadexExpression).Value = formula.ToExpression()
        c.Format = New PercentageFormat(2)
        c.AggregationFunction = AggregationTypes.Max
        Columns.AddColumna(c)
    End Sub

    Private Sub NewColumnRanking(isPercentage As Boolean)
        ' Produces, for an ordering column Y sorted descending, rank(ORDER BY Y DESC) or
        ' pctrank(ORDER BY Y DESC). The percentage variant gets a two-decimal percentage format.
        Dim orderOption = OrderByClauseForNewCalculatedColumns()
        If isPercentage Then
            NewColumn($"pctrank({orderOption})", New PercentageFormat(2))
        Else
            NewColumn($"rank({orderOption})")
        End If
    End Sub

    Private Sub NewColumnPercentile()
        ' Uses the same ORDER BY clause as the ranking columns, wrapped in percentile.
        Dim orderOption = OrderByClauseForNewCalculatedColumns()
        NewColumn($"percentile({orderOption})".NoTranslate)
    End Sub

    Private Sub NewColumnRankingAbc()
        ' Wraps the ORDER BY clause as the second argument of quantile with the constant 3, then
        ' in abc.
        Dim orderOption = OrderByClauseForNewCalculatedColumns()
        NewColumn($"abc(quantile(3 {orderOption}))".NoTranslate)
    End Sub

    ''' <summary>
    ''' Shared by the ranking, percentile and running-sum helpers. The new column gets an automatic
    ''' alias and the optional format, and is appended at the end through AddColumna rather than
    ''' inserted next to this column.
    ''' </summary>
    Private Sub NewColumn(sydadexSql As String, Optional format As IFormat = Nothing)
        Dim c = Query.NewColumn
        c.AutomaticAlias = True
        If format IsNot Nothing Then c.Format = format
        CType(c.SydadexExpression, SydadexExpression).Value = sydadexSql.ToExpression
        Columns.AddColumna(c)
    End Sub

    ''' <summary>
    ''' Produces runningsum(X ORDER BY Y) or runningpct(X ORDER BY Y), where X is this column's
    ''' internal alias. The sum keeps this column's look: it gets a clone of Format, or a format
    ''' parsed from StringFormat when Format is Nothing. The percentage variant gets a fixed
    ''' two-decimal percentage format.
    ''' </summary>
    Private Sub NewColumnAcumulatedSum(isPercentage As Boolean)
        Dim orderOption = OrderByClauseForNewCalculatedColumns()
        Dim suffix = $"({AliasInterno.EncorchetaSiToca} {orderOption})"
        If isPercentage Then
            NewColumn($"runningpct{suffix}", New PercentageFormat(2))
        Else
            suffix = $"runningsum{suffix}"
            If Format IsNot Nothing Then
                NewColumn(suffix, Format.SydadexClone)
            Else
                NewColumn(suffix, StringFormat.ToFormat)
            End If
        End If
    End Sub

    Private Function OrderByClauseForNewCalculatedColumns() As String
        ' The ordering reference is the collection's current sort column, falling back to this
        ' column when none is sorted. DESC is appended only when that reference column sorts
        ' descending.
        Dim refColumn = If(Columns.ColumnaOrden(False), Column)
        Dim result = $"ORDER BY {refColumn.AliasInterno.EncorchetaSiToca}"
        If refColumn.ModoOrden = OrderMode.Desc Then
            result = $"{result} DESC"
        End If
        Return result
    End Function

    ''' <summary>
    ''' With Shift, this column joins the multi-column sort. It keeps its position if it is already
    ''' sorted, or takes the last sorted position plus 1, for example 2 after positions 0 and 1, or
    ''' 0 when nothing is sorted. Without Shift, every other column is unsorted and this one becomes
    ''' position 0. The direction then toggles: Asc becomes Desc, and None or Desc becomes Asc.
    ''' </summary>
    Public Sub Ordenar()
        If IsReorderAllowed() = False Then Exit Sub
        Dim newOrden = 0
        If Device.IsShiftKeyDown Then
            ' KEY SHIFT
            Dim cols = Columns.ColumnasOrden
            If cols.Contains(Column) Then
                newOrden = Orden
            ElseIf cols.LastOrDefault() IsNot Nothing Then
                newOrden = cols.Last.Orden + 1
            End If
        Else
            ' NO KEY SHIFT
            For Each col In Columns.ViewModels().Where(Function(item) item IsNot Me)
                col.Desordenar()
            Next
        End If
        Select Case ModoOrden
            Case OrderMode.Asc
                ModoOrden = OrderMode.Desc
            Case OrderMode.None, OrderMode.Desc
                ModoOrden = OrderMode.Asc
        End Select
        Orden = newOrden
        ' Raised after both Orden and ModoOrden are set, so listeners see the final sort state.
        Column.RaiseColumnaOrdenada()
    End Sub

    ''' <summary>
    ''' Position -1 with OrderMode.None marks the column as unsorted. Nothing changes when
    ''' reordering is not allowed.
    ''' </summary>
    Public Sub Desordenar()
        If IsReorderAllowed() Then
            Orden = -1
            ModoOrden = OrderMode.None
        End If
    End Sub

    Public Sub SustituirObjeto(o As ICommonBusinessItem)
        Column.SustituirObjeto(o)
    End Sub

    ''' <summary>
    ''' Returns boxed True when the item was handled and False otherwise. Filtered objects and
    ''' filter business items become predicates in this column's own where clause, and other
    ''' business items are inserted as new columns next to this one.
    ''' </summary>
    Public Function TryDropItem(item As Object) As Object
        If TypeOf item Is ObjetoFiltrado Then
            CType(Expression, SydadexExpression).WhereClause.Predicados.AddPredicate(item)
        ElseIf TypeOf item Is PredicateBase Then
            Dim pred = DirectCast(item, PredicateBase)
            ' The predicate is detached from its current parent first, so dropping moves it rather
            ' than leaving it in two places.
            If pred.Padre IsNot Nothing Then
                If pred.Padre.Contains(pred) Then
                    pred.Padre.Remove(pred)
                End If
            End If
            CType(Expression, SydadexExpression).WhereClause.Predicados.AddPredicate(item)
        ElseIf TypeOf item Is ICommonBusinessItem Then
            If CType(item, ICommonBusinessItem).EsFiltro Then
                CType(Expression, SydadexExpression).WhereClause.Predicados.AddPredicate(item)
            Else
                Columns.InsertColumna(Column, item)
            End If
        Else
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Unlike TryDropItem, filters here go to the query-level predicates, not this column's where
    ''' clause.
    ''' </summary>
    Public Sub TryDropMultipleItems(items As IEnumerable(Of ICommonBusinessItem))
        For Each item In items
            If item.EsFiltro Then
                Query.Predicates.Predicados.AddPredicate(item)
            Else
                Columns.InsertColumna(Column, item)
            End If
        Next
    End Sub

#Region "Popup menu items"
    ''' <summary>
    ''' Returns the cached list when this exact view already has one. Grid column views get the full
    ''' menu and any other DependencyObject gets the chart menu. Null entries in the sequence become
    ''' separators.
    ''' </summary>
    Public Overridable Function GetOrCreatePopupItems(view As DependencyObject) As List(Of BarItem)
        If ViewHasPopupItems(view) Then
            Return PopupsItemsForViews(view)
        End If
        Dim result As IEnumerable(Of BarItem)
        If TypeOf view Is IGridColumnView Then
            result = DXFunctions.ReplaceNullForSeparators(PopUpItems(view)).ToList()
        ElseIf TypeOf view Is DependencyObject Then
            result = DXFunctions.ReplaceNullForSeparators(PopupItemsForCharts(view)).ToList()
        Else
            Return New List(Of BarItem)
        End If
        ' Quan es crea un popup-item nou, primer es netegen els popups de la mateixa vista. Ha d'existir 0 o 1.
        Dim popupsAnterioresMismaVista = PopupsItemsForViews.Keys.FirstOrDefault(Function(v) v.GetType Is view.GetType)
        If popupsAnterioresMismaVista IsNot Nothing Then
            PopupsItemsForViews.Remove(popupsAnterioresMismaVista)
        End If

        PopupsItemsForViews(view) = result
        Return result
    End Function

    Public Function ViewHasPopupItems(view As DependencyObject) As Boolean
        Return PopupsItemsForViews.ContainsKey(view)
    End Function

    Friend Sub ClearPopupItemsForViews()
        PopupsItemsForViews.Clear()
    End Sub

    ''' <summary>
    ''' The checked lambda compares the column's current bundle type and, when an aggregation is
    ''' given, also its current aggregation function. Every mode is enabled only when the query is
    ''' not blocked.
    ''' </summary>
    Private Function CreateBundleCommand(name As String, bundleType As BundleType, Optional aggregation As AggregationTypes? = Nothing)
        If aggregation Is Nothing Then
            Return New Comando(name, Function() Column.BundleType().HasValue AndAlso Column.BundleType() = bundleType, Sub() SetBundleType(bundleType), Function() Not IsQueryBlocked)
        Else
            Return New Comando(name, Function() Column.BundleType().HasValue AndAlso Column.BundleType() = bundleType AndAlso Column.ActualBundle.AggregationFunction = aggregation.Value, Sub() SetBundleType(bundleType, aggregation), Function() Not IsQueryBlocked)
        End If
    End Function

    Private Sub SetBundleType(bundleType As BundleType, Optional aggregation As AggregationFunction? = Nothing)
        If aggregation Is Nothing Then
            Column.SetBundleType(bundleType)
        Else
            Column.SetBundleType(bundleType, aggregation.Value)
        End If
        ' Bundling changes what is shown, so usability and visibility are re-notified.
        RaiseBundlePropoertiesChanged()
    End Sub

    Public Sub RaiseBundlePropoertiesChanged()
        RaisePropertyChanged(NameOf(IsUsable))
        RaisePropertyChanged(NameOf(Visible))
    End Sub

    Private Function CreateShowBarItem() As BarItem
        Dim item = CrearBarItem(ShowCommand)
        ' The DataContext is set so that the Visible binding resolves against this view model. The
        ' inverse converter shows Show only while the column is hidden, and CreateHideBarItem
        ' shows Hide only while it is visible.
        item.DataContext = Me
        item.SetBinding(BarItem.IsVisibleProperty, New Binding(NameOf(Visible)) With {.Converter = ConverterHandlerExtension.GetValueConverter(Of InverseBooleanConverter)()})
        Return item
    End Function

    Private Function CreateHideBarItem() As BarItem
        Dim item = CrearBarItem(HideCommand)
        item.DataContext = Me
        item.SetBinding(BarItem.IsVisibleProperty, New Binding(NameOf(Visible)))
        Return item
    End Function

    Private Function CreateLocalizeBusinessItemOnCatalogBarItem(view As DependencyObject) As BarItem
        Dim item = CrearBarItem(LocalizeBusinessItemOnCatalogCommand)
        ' The command parameter must be a Visual, so a non-visual view is replaced by its nearest
        ' logical ancestor Visual.
        If TypeOf view Is Visual Then item.CommandParameter = view Else item.CommandParameter = view.LogicalTreeAncestor(Of Visual)
        Return item
    End Function

    Private Sub ReplaceWithCalculation(formula As String)
        ' Marks the column as a measure and parses the formula against the column's catalog.
        ' EndUpdate(True) always notifies, and may report a column type change.
        BeginUpdate()
        Column.EsIndicador = True
        CType(Column.SydadexExpression, SydadexExpression).Value = formula.ToExpression(Column.Catalog)
        EndUpdate(True)
    End Sub

    ''' <summary>
    ''' Enabled only when exactly two columns are selected in the view. The first and last selected
    ''' columns become the operands.
    ''' </summary>
    Private Function ComandoOperacionAB(operador As OperadoresColumnaCalculada, view As IColumnView) As Comando
        Return New Comando(operador.DescriptionAttribute,
                           Sub() NuevaColumnaOperacionAB(operador, view),
                           Function() view.ColumnasSeleccionadas.Count = 2)
    End Function

    Protected Overridable Sub NuevaColumnaOperacionAB(operador As OperadoresColumnaCalculada, view As IColumnView)
        Dim cs = view.ColumnasSeleccionadas()
        MetodosColumnas.NuevaColumnaOperacionAB(cs.First, cs.Last, operador)
    End Sub

    ''' <summary>
    ''' Must be paired with EndUpdate. It records the update flag plus the measure flag, SQL and
    ''' alias, which EndUpdate compares after the edit.
    ''' </summary>
    Private Sub BeginUpdate()
        _IsBeingUpdated = True
        _PreviousUpdateIsMeasure = EsIndicador
        _PreviousUpdateSydadexSql = Column.SydadexSql
        _PreviousUpdateAlias = [Alias]
    End Sub

    Private Sub EndUpdate(hasChanged As Boolean)
        If hasChanged Then
            Column.NotifySomePropertiesMightHaveChanges()
            RaisePropertyChanged(Nothing)
        End If
        _IsBeingUpdated = False
        ' Fires only for a calculated column whose measure flag flipped while its alias and SQL
        ' stayed the same. For example, a properties window that only switches a calculation from
        ' measure to non-measure notifies the collection.
        If IsCalculated AndAlso Me._PreviousUpdateIsMeasure <> EsIndicador AndAlso Me._PreviousUpdateAlias = [Alias] AndAlso Me._PreviousUpdateSydadexSql = Column.SydadexSql Then Columns.ViewModels.RaiseColumnTypeChanged(Column)
    End Sub
#End Region
#End Region

#Region "Dispose"
    Public Event Disposed As EventHandler

    ''' <summary>
    ''' Mirrors the constructor's subscriptions, then drops the cached menu items and raises
    ''' Disposed.
    ''' </summary>
    Public Overrides Sub Dispose()
        If HayReferenciaAPanel() Then RemoveHandler Query.Panel.QueryUpdated, AddressOf OnPanelQueryUpdated
        RemoveHandler Column.RequestUpdateEvent, AddressOf OnColumnaSolicitudActualizar
        RemoveHandler ExtensionesDeCatalogos.CatalogSelectedLanguageChanged, AddressOf OnCatalogSelectedLanguageChanged
        ClearPopupItemsForViews()
        RaiseEvent Disposed(Me, EventArgs.Empty)
    End Sub
#End Region

#Region "Methods of context menu"
    Public Iterator Function PopUpItems(view As DependencyObject) As IEnumerable(Of BarItem)
        Yield CrearBarItem(PropiedadesColumnaCommand, True)
        Yield CrearBarItem(PropiedadesFiltroColumnaCommand, True)
        Yield CrearBarItem(CreateFinalFilterCommand, True)
        Yield CrearBarItem(FormatoCommand, True)
        Yield CrearBarItem(AlignmentCommand, True)
        ' The Add Column and Replace With submenus appear only when the query's catalog has items.
        If Columns.Query.Catalog?.Items IsNot Nothing Then Yield New BarSubItemIObjetoContainer(Literals.AddColumn, Columns.Query.Catalog.Items.OfType(Of ICommonBusinessItem), AgregarCommand)
        ' The calculated-column submenu is built for the current view, so two-column operations
        ' can read its selection.
        Yield CrearBarItem(New Comando(Literals.AddCalculatedColumn, Function() Not IsQueryBlocked(), ComandosCalculados(CType(view, IColumnView))), True)
        If Columns.Query.Catalog?.Items IsNot Nothing Then Yield New BarSubItemIObjetoContainer(Literals.ReplaceWith, Columns.Query.Catalog.Items.OfType(Of ICommonBusinessItem), SustituirCommand)
        Yield CrearBarItem(ReplaceByCalculationCommand, True)
        Yield CrearBarItem(OpenDocumentationCommand, True)
        Yield CreateLocalizeBusinessItemOnCatalogBarItem(view)
        Yield CrearBarItem(ActivarColumnaCommand, True)
        Yield CrearBarItem(DesactivarColumnaCommand, True)
        Yield CreateShowBarItem()
        Yield CreateHideBarItem()
        Yield CrearBarItem(BundleCommand, True)
        Yield CrearBarItem(BundleModeCommand, True)
        Yield CrearBarItem(EliminarColumnaCommand, True)
    End Function

    Public Iterator Function PopupItemsForCharts(view As DependencyObject) As IEnumerable(Of BarItem)
        ' Replace-with entries are flattened directly into the chart menu. The Nothing after them
        ' becomes a separator in GetOrCreatePopupItems.
        For Each item In New BarSubItemIObjetoContainer(String.Empty, Query.Catalog.Items.OfType(Of ICommonBusinessItem), SustituirCommand).GetNewItems()
            Yield item
        Next
        Yield CrearBarItem(ReplaceByCalculationCommand, True)
        Yield Nothing
        Yield CrearBarItem(ActivarColumnaCommand, True)
        Yield CrearBarItem(DesactivarColumnaCommand, True)
        Yield CreateShowBarItem()
        Yield CreateHideBarItem()
        Yield CrearBarItem(OrdenarColumnaCommand)
        Yield CrearBarItem(PropiedadesColumnaCommand)
        Yield CrearBarItem(PropiedadesFiltroColumnaCommand)
        Yield CrearBarItem(FormatoCommand)
        Yield CrearBarItem(OpenDocumentationCommand, True)
        Yield CreateLocalizeBusinessItemOnCatalogBarItem(view)
        Yield CrearBarItem(EliminarColumnaCommand, True)
    End Function

    ''' <summary>
    ''' Nothing yields a separator before the Add Calculated Column entry. One two-column operation
    ''' is added per OperadoresColumnaCalculada value when the view is an IColumnView.
    ''' </summary>
    Private Iterator Function ComandosCalculados(view As IColumnView) As IEnumerable(Of Comando)
        Yield PorcentajeTotalCommand
        Yield New Comando("Ranking", Sub() NewColumnRanking(False), Nothing)
        Yield New Comando(Literals.RankingPercentage, Sub() NewColumnRanking(True), Nothing)
        Yield New Comando(Literals.RankingAbc, Sub() NewColumnRankingAbc(), Nothing)
        Yield New Comando(Literals.Percentile, Sub() NewColumnPercentile(), Nothing)
        Yield New Comando(Literals.CumulativeSum, Sub() NewColumnAcumulatedSum(False), Nothing)
        Yield New Comando(Literals.CumulativeSumPercentageBetweenParentheses, Sub() NewColumnAcumulatedSum(True), Nothing)
        If TypeOf view Is IColumnView Then
            For Each operador As OperadoresColumnaCalculada In [Enum].GetValues(GetType(OperadoresColumnaCalculada))
                Yield ComandoOperacionAB(operador, view)
            Next
        End If
        Yield Nothing
        Yield AgregarColumnaCalculadaCommand
    End Function

#Region "Replace By Calculation"
    ''' <summary>
    ''' Each option is enabled by the column's data type. Counts apply to dimensions, divisions to
    ''' numeric non-date measures, and Year and Month to dates. For example, expression SQL S
    ''' becomes S/1000. BindVisibility is set on every option.
    ''' </summary>
    Private Iterator Function ReplaceWithCalculationCommands() As IEnumerable(Of Comando)
        Yield New Comando(Literals.CountFemale,
                          Sub() ReplaceWithCalculation($"count({CType(Column.SydadexExpression, SydadexExpression).SydadexSql})"),
                          Function() IsEditAllowed() AndAlso Column.IsBusinessItem AndAlso Column.BusinessItem.EsDimension) With {.BindVisibility = True}
        Yield New Comando(Literals.CountFemaleDistinct,
                          Sub() ReplaceWithCalculation($"count(distinct {CType(Column.SydadexExpression, SydadexExpression).SydadexSql})"),
                          Function() IsEditAllowed() AndAlso Column.IsBusinessItem AndAlso Column.BusinessItem.EsDimension) With {.BindVisibility = True}
        Yield New Comando(String.Format(Literals.DivideByParameter, 1000.ToString("N0")),
                          Sub() ReplaceWithCalculation($"{CType(Column.SydadexExpression, SydadexExpression).SydadexSql}/1000"),
                          Function() IsEditAllowed() AndAlso Column.IsBusinessItem AndAlso Column.EsIndicador AndAlso Column.DataType.IsNumericType AndAlso Not Column.DataType.IsDateType) With {.BindVisibility = True}
        Yield New Comando(String.Format(Literals.DivideByParameter, 1000000.ToString("N0")),
                          Sub() ReplaceWithCalculation($"{CType(Column.SydadexExpression, SydadexExpression).SydadexSql}/1000000"),
                          Function() IsEditAllowed() AndAlso Column.IsBusinessItem AndAlso Column.EsIndicador AndAlso Column.DataType.IsNumericType AndAlso Not Column.DataType.IsDateType) With {.BindVisibility = True}
        Yield New Comando(Literals.Year,
                          Sub() ReplaceWithCalculation($"year({CType(Column.SydadexExpression, SydadexExpression).SydadexSql})"),
                          Function() IsEditAllowed() AndAlso Column.IsBusinessItem AndAlso Column.DataType.IsDateType) With {.BindVisibility = True}
        Yield New Comando(Literals.Month,
                          Sub() ReplaceWithCalculation($"month({CType(Column.SydadexExpression, SydadexExpression).SydadexSql})"),
                          Function() IsEditAllowed() AndAlso Column.IsBusinessItem AndAlso Column.DataType.IsDateType) With {.BindVisibility = True}
    End Function
#End Region

#End Region

#Region "Private Bundle extension methods"
    ''' <summary>
    ''' IsCalculated is read when this sequence is enumerated, and only calculated columns get the
    ''' Recalculate mode. The aggregate modes differ only in the aggregation function.
    ''' </summary>
    Private Iterator Function BundleModeCommands() As IEnumerable(Of Comando)
        Yield CreateBundleCommand(Literals.Hide, BundleType.Hide)
        Yield CreateBundleCommand(Literals.GroupVerb, BundleType.Groupper, Nothing)
        If IsCalculated Then Yield CreateBundleCommand(Literals.Recalculate, BundleType.Calculate)
        Yield CreateBundleCommand(Literals.Sum, BundleType.AggregateCommand, AggregationTypes.Sum)
        Yield CreateBundleCommand(Literals.Average, BundleType.AggregateCommand, AggregationTypes.Avg)
        Yield CreateBundleCommand(Literals.Minimum, BundleType.AggregateCommand, AggregationTypes.Min)
        Yield CreateBundleCommand(Literals.Maximum, BundleType.AggregateCommand, AggregationTypes.Max)
        Yield CreateBundleCommand(Literals.Count, BundleType.AggregateCommand, AggregationTypes.Count)
    End Function
#End Region

End Class
End Namespace
