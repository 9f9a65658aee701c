' Base for single and compound predicates. It holds display and scoping settings (name, enabled,
' inverted, panel and sheet filtering, edit view) and turns most changes to them into
' RequestUpdateEvent through LanzarSolicitudActualizar. BeginUpdate and EndUpdate bracket a batch:
' while the flag is set, requests are only recorded, and EndUpdate raises at most one event for
' the whole batch. The flag is a single Boolean, not a counter, so nested batches end at the first
' EndUpdate. Padre links the predicate to the collection that holds it, which Delete uses to
' remove it.
Imports Sydadex.Sql

Public MustInherit Class PredicateBase
    Inherits SydadexExpression
    Implements IQueryPredicateBase
    Implements IActualizador

    Protected Sub New()
    End Sub

    Public Sub BeginUpdate()
        _IsBeingUpdated = True
    End Sub

    ''' <summary>
    ''' The flag is cleared before raising, so requests made by handlers of this event are raised
    ''' directly instead of being deferred again.
    ''' </summary>
    Public Sub EndUpdate()
        _IsBeingUpdated = False
        If _RaiseUpdatedOnEndUpdate Then
            _RaiseUpdatedOnEndUpdate = False
            LanzarSolicitudActualizar(Me, EventArgs.Empty)
        End If
    End Sub

    Public Sub NotifySomePropertiesMightHaveChanges(sender As Object, e As EventArgs)
        ' A Nothing property name is the usual signal that all properties may have changed.
        RaisePropertyChanged(Nothing)
        LanzarSolicitudActualizar(sender, e)
    End Sub

    Private _Name As String
    ''' <summary>
    ''' The setter also notifies ShortReadableString, because a non-empty Name replaces that text.
    ''' </summary>
    Public Property Name As String
        Get
            Return _Name
        End Get
        Set(value As String)
            _Name = value
            RaisePropertyChanged("Name")
            RaisePropertyChanged("ShortReadableString")
        End Set
    End Property

    Private _PanelFilterMode As PanelFilterMode
    Public Property PanelFilterMode As PanelFilterMode
        Get
            Return _PanelFilterMode
        End Get
        Set(value As PanelFilterMode)
            ' Only a real change notifies and requests an update.
            If value <> _PanelFilterMode Then
                _PanelFilterMode = value
                RaisePropertyChanged("PanelFilterMode")
                LanzarSolicitudActualizar(Me, EventArgs.Empty)
            End If
        End Set
    End Property

    Private _PanelsFiltered As IEnumerable(Of String)
    Public Property PanelsFiltered As IEnumerable(Of String)
        Get
            ' Nothing means no panel limit. An empty array means SpecificPanels with no list
            ' stored yet.
            If PanelFilterMode <> PanelFilterMode.SpecificPanels Then Return Nothing
            Return If(_PanelsFiltered Is Nothing, {}, _PanelsFiltered)
        End Get
        Set(value As IEnumerable(Of String))
            _PanelsFiltered = value
            RaisePropertyChanged("PanelsFiltered")
            ' The list is stored in any mode, but an update is requested only when it takes
            ' effect, under SpecificPanels with a non-null list.
            If PanelFilterMode = PanelFilterMode.SpecificPanels AndAlso
                value IsNot Nothing Then
                LanzarSolicitudActualizar(Me, EventArgs.Empty)
            End If
        End Set
    End Property


    Private _EditView As PredicateEditView = PredicateEditView.Auto
    Public Property EditView As PredicateEditView
        Get
            Return _EditView
        End Get
        Set(value As PredicateEditView)
            _EditView = value
        End Set
    End Property

    Private _IsEnabled As Boolean = True
    Public Property IsEnabled As Boolean
        Get
            Return _IsEnabled
        End Get
        Set(value As Boolean)
            _IsEnabled = value
            RaisePropertyChanged("IsEnabled")
            LanzarSolicitudActualizar(Me, EventArgs.Empty)
        End Set
    End Property

    Private _IsInverted As Boolean = False
    Public Property IsInverted As Boolean
        Get
            Return _IsInverted
        End Get
        Set(value As Boolean)
            ' Both text properties are notified because AddInvertedIconIfNeeded prefixes them with
            ' a marker while inverted.
            _IsInverted = value
            RaisePropertyChanged("IsInverted")
            RaisePropertyChanged("ReadableString")
            RaisePropertyChanged("ShortReadableString")
            LanzarSolicitudActualizar(Me, EventArgs.Empty)
        End Set
    End Property

    Private _SheetFilterMode As SheetFilterMode
    Public Property SheetFilterMode As SheetFilterMode
        Get
            Return _SheetFilterMode
        End Get
        Set(value As SheetFilterMode)
            _SheetFilterMode = value
            RaisePropertyChanged("SheetFilterMode")
        End Set
    End Property

    Private _SheetsFiltered As IEnumerable(Of String)
    Public Property SheetsFiltered As IEnumerable(Of String)
        Get
            Return _SheetsFiltered
        End Get
        Set(value As IEnumerable(Of String))
            ' A non-null list is copied with ToList and switches the mode to NotGlobal; Nothing
            ' switches it to Global. The mode is set before the field, so its notification goes
            ' out first.
            If value IsNot Nothing Then
                value = value.ToList
                SheetFilterMode = SheetFilterMode.NotGlobal
            Else
                SheetFilterMode = SheetFilterMode.Global
            End If
            _SheetsFiltered = value
            RaisePropertyChanged("SheetsFiltered")
            LanzarSolicitudActualizar(Me, EventArgs.Empty)
        End Set
    End Property

    Public ReadOnly Property ReadableString As String
        Get
            Return ToReadableString()
        End Get
    End Property

    Public ReadOnly Property ShortReadableString As String
        Get
            ' A non-empty Name takes precedence over the generated short text.
            If Name.IsNotNullOrEmpty Then
                Return Name
            End If
            Return ToShortReadableString()
        End Get
    End Property

    Public Event RequestUpdateEvent As EventHandler Implements IActualizador.RequestUpdateEvent

    Private _IsBeingUpdated As Boolean
    Private _RaiseUpdatedOnEndUpdate As Boolean

    ''' <summary>
    ''' Producirá el lanzamiento del evento correspondiente cuando se pida al
    ''' valor actual a no ser que se esté realizando alguna operatoria por lotes
    ''' (por ejemplo porque se está haciendo carga de datos desde backend) en la
    ''' que se producirá el evento una vez se pulse el fin de lote.
    ''' </summary>
    Protected Sub LanzarSolicitudActualizar(sender As Object, e As EventArgs)
        If Not _IsBeingUpdated Then
            RaiseEvent RequestUpdateEvent(sender, e)
        Else
            _RaiseUpdatedOnEndUpdate = True
        End If
    End Sub

    Protected Overrides Sub RaiseExpressionChanged(sender As Object, e As EventArgs)
        ' Expression changes made while the value is being updated raise no request.
        If UpdatingValue Then Exit Sub
        LanzarSolicitudActualizar(sender, e)
    End Sub

    Protected Overrides Sub RaiseExpressionChanged()
        If UpdatingValue Then Exit Sub
        LanzarSolicitudActualizar(Me, EventArgs.Empty)
    End Sub

    Protected Function AddInvertedIconIfNeeded(text As String) As String
        If IsInverted Then
            Return String.Format("➖ {0}", text)
        Else
            Return text
        End If
    End Function

    ''' <summary>
    ''' An inverted predicate becomes if(pred)=NO. A compound predicate with two or more children
    ''' starts on a new line and passes through Entreparentesis and Tabulado. Inversion is checked
    ''' first, so an inverted compound gets no such wrapping.
    ''' </summary>
    Public Function SydadexSqlWithParentesisIfNeeded() As String
        Dim pred As String = SydadexSql()
        If IsInverted Then
            Return String.Format("if({0})=NO", pred)
        ElseIf TypeOf (Me) Is MultiPredicateBase AndAlso
               CType(Me, MultiPredicateBase).Predicados.Count > 1 Then
            Return vbNewLine & pred.Entreparentesis.Tabulado
        End If
        Return pred
    End Function

    Public Function GetToolTip() As String
        Dim txt As String = Nothing
        If BusinessItem IsNot Nothing AndAlso BusinessItem.EsFiltro Then
            txt = BusinessItem.GetToolTip()
        End If
        ' Without a tooltip from a filter business item, the readable text is used instead.
        If txt.IsNullOrEmpty Then
            txt = ReadableString
            ' Esto es temporal, sólo para depurar
            If Device.IsControlKeyDown Then
                txt = (txt.EmptyStringIfNull & vbNewLine & vbNewLine & SydadexSqlWithoutUnnecessaryGuids()).TrimAllWhitespace
            End If
        End If
        Return txt
    End Function

    ''' <summary>
    ''' The predicate in Sydadex SQL with a guid only where the name of the business item alone
    ''' does not tell which item it is.
    ''' </summary>
    Public Function SydadexSqlWithoutUnnecessaryGuids() As String
        Return Catalog.RemoveUnnecessaryGuids(CType(Me, IExpression).SydadexSqlWithGuids)
    End Function

    Public Sub OnCatalogLanuageChanged(cat As ICommonCatalog, lang As Languages)
        ' Only a language change in this predicate's own catalog, compared by reference, refreshes
        ' the two texts.
        If cat Is Catalog Then
            RaisePropertyChanged("ReadableString")
            RaisePropertyChanged("ShortReadableString")
        End If
    End Sub

    Public Sub Delete()
        ' Does nothing when Padre is Nothing, that is, when no collection holds the predicate.
        Me.Padre?.Remove(Me)
    End Sub

    Public Padre As PredicateCollection

    ''' <summary>
    ''' Objects that hand the catalog on to the predicates they hold.
    ''' </summary>
    Public Interface IInyectarCatalgo
        Property Catalog As ICommonCatalog
    End Interface

    ''' <summary>
    ''' Objects that hand the owner of the parameters on to the predicates they hold.
    ''' </summary>
    Public Interface IInyectarPrametros
        Property ParameterDependent As IParameterDependent
    End Interface

End Class
