' Dialog panel for editing a TOP filter on a query. The filter holds a row limit, which can be a
' percentage, plus order-by and group-by columns picked from the query's columns. The constructor
' sets the given TopFilter as the view model, enables the filter and fills in a default limit. The
' shared Show methods build the panel, show it, and turn the outcome into a PanelResult. Saving
' requires order columns whenever group columns are set.
Imports System.ComponentModel
Imports System.Windows
Imports Sydadex
Imports ValmeZo
Imports ValmeZo.Language
Imports Sydadex.Sql
Imports DorsaVel.Controls
Imports DorsaVel.Paneles

Namespace Reports

Public Class PanelSelectTop

    Inherits PanelBase

    Friend WithEvents ControlOrdenacion As ControlOrdenacionConsulta

    <ModelProperty>
    Public Property Name As String
        Get
            Return _Name
        End Get
        Set(value As String)
            _Name = value
        End Set
    End Property
    Dim _Name As String

    <ModelProperty>
    Public Property IsEnabled As Boolean
        Get
            Return _IsEnabled
        End Get
        Set(value As Boolean)
            _IsEnabled = value
        End Set
    End Property
    Dim _IsEnabled As Boolean

    <ModelProperty>
    Public Property Limit As Integer
        Get
            Return _Limit
        End Get
        Set(value As Integer)
            _Limit = value
        End Set
    End Property
    Dim _Limit As Integer

    <ModelProperty>
    Public Property IsPercent As Boolean
        Get
            Return _IsPercent
        End Get
        Set(value As Boolean)
            _IsPercent = value
        End Set
    End Property
    Dim _IsPercent As Boolean

    <ModelProperty>
    Public Property OrderBy As IEnumerable(Of IColumnOrder)
        Get
            Return _OrderBy
        End Get
        Set(value As IEnumerable(Of IColumnOrder))
            _OrderBy = value
        End Set
    End Property
    Dim _OrderBy As IEnumerable(Of IColumnOrder)

    <ModelProperty>
    Public Property GroupBy As IEnumerable(Of String)
        Get
            Return _GroupBy
        End Get
        Set(value As IEnumerable(Of String))
            _GroupBy = value
        End Set
    End Property
    Dim _GroupBy As IEnumerable(Of String)

    ''' <summary>
    ''' Percent mode needs a dialect that supports TOP PERCENT and an enabled filter.
    ''' </summary>
    Public ReadOnly Property AllowPercent As Boolean
        Get
            Return Me._DialectAllowPercen AndAlso Me.IsEnabled
        End Get
    End Property
    Dim _DialectAllowPercen As Boolean

    Public ReadOnly Property AvailableColumns As IEnumerable(Of NameWithIcon)
        Get
            Return _AvailableColumns
        End Get
    End Property
    Dim _AvailableColumns As IEnumerable(Of NameWithIcon)

    ''' <summary>
    ''' The filter being edited. Show inspects this same instance after the dialog closes.
    ''' </summary>
    ReadOnly FiltroTop As TopFilter

    Sub New(topFilter As TopFilter, availableColumns As IEnumerable(Of NameWithIcon), dialect As SqlDialect)
        MyBase.New(Literals.ConfigureTop)
        InitializeComponent()

        Me.FiltroTop = topFilter
        Me._AvailableColumns = availableColumns

        ' The filter becomes the view model before IsEnabled and Limit are set below.
        EstablecerViewModel(FiltroTop, False)

        Me._DialectAllowPercen = dialect.AllowTopPercent()
        Me.IsEnabled = True

        ' For an Integer, Nothing is 0, so a limit of 0 becomes the default of 3.
        If Me.Limit = Nothing Then
            Me.Limit = 3
        End If

        ' Announces the defaults set above and the AllowPercent value that depends on them.
        Me.NotifySomePropertiesMightHaveChanged()

        Me.StartSize = New Size(520, 380)
        AcceptIconVisible = False
    End Sub

    Public Overrides Function GuardarCambios() As Boolean
        ' Grouping without ordering is refused. For example, GroupBy {"Region"} with an empty
        ' OrderBy shows the message and returns False; otherwise the base class saves.
        If Not GroupBy.IsNullOrEmpty AndAlso OrderBy.IsNullOrEmpty Then
            UserInteraction.Box(Literals.WhenGroupColumnsExistsNeedTospecifyOrderColumns)
            Return False
        Else
            Return MyBase.GuardarCambios()
        End If
    End Function

    Public Shared Function Show(topFilter As TopFilter, query As Query) As PanelResult(Of TopFilter)
        ' Offers the query's columns as name-with-icon entries and takes the dialect from the
        ' query's catalog.
        Return Show(topFilter, query.Columns.Select(Function(col) col.ToNameWithIcon), query.Catalog.Dialect)
    End Function

    Public Shared Function Show(topFilter As TopFilter, availableColumns As IEnumerable(Of NameWithIcon), dialect As SqlDialect) As PanelResult(Of TopFilter)
        Dim tp As TopFilter = Nothing

        ' A missing filter is replaced with a new one, so the panel always has an instance to
        ' edit.
        If topFilter Is Nothing Then
            tp = New TopFilter
        Else
            tp = topFilter
        End If

        If VentanaBase.MostrarVentana(New PanelSelectTop(tp, availableColumns, dialect)) Then
            ' An accepted filter with nothing assigned comes back as Nothing but is still flagged
            ' as accepted, which callers can tell apart from Cancelled.
            If tp.IsAnyPropertyAssigned Then
                Return New PanelResult(Of TopFilter)(tp, True)
            Else
                Return New PanelResult(Of TopFilter)(Nothing, True)
            End If
        Else
            Return PanelResult(Of TopFilter).Cancelled()
        End If
    End Function

End Class

End Namespace
