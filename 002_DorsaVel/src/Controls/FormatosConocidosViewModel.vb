' Builds the catalogue of selectable display formats, one FormatTypeViewModel per format type,
' each pairing its preset IFormat instances with an example value to preview.
' FormatosConocidosViewModel also keeps a separate editable CustomFormat whose string drives the
' custom group. Its Format property converts both ways between a single IFormat and a selected
' group plus selected entry, matching presets by their serialized form. When the selection,
' currency symbol or list choice changes, the resulting format is pushed into the owning
' ControlSeleccionFormato, if one was supplied.
Imports ValmeZo
Imports ValmeZo.Model
Imports ValmeZo.Language.Literals
Imports System.ComponentModel
Imports Crono.Sql

Namespace Controls
Public Class FormatosConocidosViewModel
    Inherits NotifyPropertyChanged

    Private _Grupos As New List(Of FormatTypeViewModel)

    Public ReadOnly Property Grupos As List(Of FormatTypeViewModel)
        Get
            Return _Grupos
        End Get
    End Property

    ''' <summary>
    ''' Filtered again on every read. Because IsVisible raises no change notification,
    ''' ChangeFormatGroupVisibility raises this property's notification instead.
    ''' </summary>
    Public ReadOnly Property VisibleGroups As IEnumerable(Of FormatTypeViewModel)
        Get
            Return Me.Grupos.Where(Function(g) g.IsVisible)
        End Get
    End Property

    Private _GrupoSeleccionado As FormatTypeViewModel
    Public Property GrupoSeleccionado As FormatTypeViewModel
        Get
            Return _GrupoSeleccionado
        End Get
        Set(value As FormatTypeViewModel)
            _GrupoSeleccionado = value
            RaisePropertyChanged(NameOf(GrupoSeleccionado))
        End Set
    End Property

    ''' <summary>
    ''' Eight entries: the default, 1 to 6 decimals, and a zero-decimal entry without thousands
    ''' separator that only the numeric list has.
    ''' </summary>
    Public Shared Function FormatosNumericos() As IEnumerable(Of IFormat)
        Return {New NumberFormat, New NumberFormat With {.NumberOfDecimals = 1}, New NumberFormat With {.NumberOfDecimals = 2},
            New NumberFormat With {.NumberOfDecimals = 3}, New NumberFormat With {.NumberOfDecimals = 4}, New NumberFormat With {.NumberOfDecimals = 5},
            New NumberFormat With {.NumberOfDecimals = 6}, New NumberFormat With {.NumberOfDecimals = 0, .ShowThousandsSeparator = False}}
    End Function

    Public Shared Function FormatosMoneda() As IEnumerable(Of IFormat)
        Return {New CurrencyFormat, New CurrencyFormat With {.NumberOfDecimals = 1}, New CurrencyFormat With {.NumberOfDecimals = 2},
            New CurrencyFormat With {.NumberOfDecimals = 3}, New CurrencyFormat With {.NumberOfDecimals = 4}, New CurrencyFormat With {.NumberOfDecimals = 5},
            New CurrencyFormat With {.NumberOfDecimals = 6}}
    End Function

    Public Shared Function FormatosPorcentajes() As IEnumerable(Of IFormat)
        Return {New PercentageFormat, New PercentageFormat With {.NumberOfDecimals = 1}, New PercentageFormat With {.NumberOfDecimals = 2},
            New PercentageFormat With {.NumberOfDecimals = 3}, New PercentageFormat With {.NumberOfDecimals = 4}}
    End Function

    ''' <summary>
    ''' One DateTimeFormat per known pattern. The Select is lazy, so each enumeration builds fresh
    ''' instances.
    ''' </summary>
    Public Shared Function FormatosFechas() As IEnumerable(Of IFormat)
        Return DateTimeFormat.KnownDateTimeFormats.Select(Function(format) New DateTimeFormat With {.StringFormat = format})
    End Function

    Public Shared Function FormatosCientifico() As IEnumerable(Of IFormat)
        Return {New ScientificFormat, New ScientificFormat With {.NumberOfDecimals = 1}, New ScientificFormat With {.NumberOfDecimals = 2},
            New ScientificFormat With {.NumberOfDecimals = 3}, New ScientificFormat With {.NumberOfDecimals = 4}, New ScientificFormat With {.NumberOfDecimals = 5},
            New ScientificFormat With {.NumberOfDecimals = 6}}
    End Function


    Public Shared Function FormatosPersonalizados() As IEnumerable(Of IFormat)
        Return {New CustomFormat With {.StringFormat = "0"}, New CustomFormat With {.StringFormat = "0.00"}, New CustomFormat With {.StringFormat = "#,##0"},
            New CustomFormat With {.StringFormat = "#,##0.00"}, New CustomFormat With {.StringFormat = "#,##0, M"}, New CustomFormat With {.StringFormat = "#,##0,, Mill"},
            New CustomFormat With {.StringFormat = "0%"}, New CustomFormat With {.StringFormat = "0.00%"}, New CustomFormat With {.StringFormat = "#,##0 USD"},
            New CustomFormat With {.StringFormat = "0.00E+00"}, New CustomFormat With {.StringFormat = "##0.0E+0"}, New CustomFormat With {.StringFormat = "#,##0 Mb"},
            New CustomFormat With {.StringFormat = "Volume: #,##0 l"}, New CustomFormat With {.StringFormat = "# °"},
            New CustomFormat With {.StringFormat = "# cm²"}}
    End Function

    Friend Sub New()
        ' The basic group is built from explicit Formato entries, each with its own first
        ' argument, instead of one shared example value. Its Default entry is what a Nothing
        ' format maps to.
        Grupos.Add(New FormatTypeViewModel(GetType(BasicFormat), {New Formato(_Default, New BasicFormat With {.FormatType = BasicFormatTypes.[Default]}),
                 New Formato(TextWithoutFormat, New BasicFormat With {.FormatType = BasicFormatTypes.TextWithoutFormat}),
                 New Formato(Hyperlink, New BasicFormat With {.FormatType = BasicFormatTypes.Hyperlink})}))
        Grupos.Add(New FormatTypeViewModel(GetType(NumberFormat), 1234.12345678, FormatosNumericos))
        Grupos.Add(New FormatTypeViewModel(GetType(CurrencyFormat), 1234.12345678, FormatosMoneda))
        Grupos.Add(New FormatTypeViewModel(GetType(PercentageFormat), 0.12345678, FormatosPorcentajes))
        Grupos.Add(New FormatTypeViewModel(GetType(DateTimeFormat), DateTime.Now, FormatosFechas))
        ' Example duration of 50000 minutes plus 1 second, which is 34 days, 17 hours, 20 minutes
        ' and 1 second.
        Grupos.Add(New FormatTypeViewModel(GetType(DurationFormat), New TimeSpan(0, 0, 50000, 1), {New DurationFormat()}))
        Grupos.Add(New FormatTypeViewModel(GetType(ScientificFormat), 1234.12345678, FormatosCientifico))
        Grupos.Add(New FormatTypeViewModel(GetType(ImageFormat), Image, {New ImageFormat()}))
        Grupos.Add(New FormatTypeViewModel(GetType(CustomFormat), 123456789.123456789, FormatosPersonalizados))
        ' Runs the setter with Nothing, which selects the basic group's Default entry. Control is
        ' still Nothing at this point, so no control is updated during construction.
        Format = Nothing
    End Sub

    Sub New(c As ControlSeleccionFormato)
        Me.New()
        Control = c
    End Sub

    Private ReadOnly Control As ControlSeleccionFormato

    ''' <summary>
    ''' Single editable instance behind the custom group. Format returns this object itself whenever
    ''' the custom group is selected, rather than one of the presets.
    ''' </summary>
    Private ReadOnly CustomFormat As New CustomFormat

    Public ReadOnly Property CustomFormatExample As String
        Get
            ' Uses the same sample number as the custom group's presets, so the live preview
            ' matches their examples.
            Return ExtensionesDeFormat.ApplyFormatTo(Me.CustomFormat, 123456789.123456789)
        End Get
    End Property
    Public Property CustomFormatString As String
        Get
            Return CustomFormat.StringFormat
        End Get
        Set(value As String)
            CustomFormat.StringFormat = value
            RaisePropertyChanged(NameOf(CustomFormatString))
            ' The example is derived from the string, so both notifications are raised together.
            RaisePropertyChanged(NameOf(CustomFormatExample))
        End Set
    End Property

    Private _CurrencySymbol As String
    Public Property CurrencySymbol() As String
        Get
            Return _CurrencySymbol
        End Get
        Set(ByVal value As String)
            _CurrencySymbol = value
            ' The constructor adds a currency group; First would throw if that group were removed
            ' from Grupos.
            Dim Listado = Me.Grupos.First(Function(g) g.FormatType Is GetType(CurrencyFormat))
            ' Mutates the preset IFormat objects themselves, so the symbol stays on them however
            ' often the wrapper sequence is re-enumerated.
            Listado.Formatos.ForEach(Sub(format) format.Format.Cast(Of CurrencyFormat)().CurrencySymbol = value)
            ' The Select built in the FormatTypeViewModel constructor is lazy and creates new
            ' Formato wrappers on each pass. Copying to a list fixes one set of wrappers and gives
            ' bindings a new reference to reload.
            Listado.Formatos = Listado.Formatos.ToList()
            Listado.RaisePropertyChanged(NameOf(Listado.Formatos))
            RaisePropertyChanged(NameOf(CurrencySymbol))
            RefreshControlSelectedFormat()
        End Set
    End Property

    Public Property Format As IFormat
        Get
            ' Returns the shared editable CustomFormat when the custom group is selected.
            ' Otherwise it returns the selected entry's format, or Nothing when no group or entry
            ' is selected.
            Return If(GrupoSeleccionado?.FormatType Is GetType(CustomFormat), CustomFormat, GrupoSeleccionado?.FormatoSeleccionado?.Format)
        End Get
        Set(ByVal value As IFormat)
            ' Nothing is treated as the basic Default format, so a reset selects that entry.
            If value Is Nothing Then value = New BasicFormat With {.FormatType = BasicFormatTypes.[Default]}
            If TypeOf (value) Is CustomFormat Then
                GrupoSeleccionado = Me.Grupos.FirstOrDefault(Function(g) g.FormatType = GetType(CustomFormat))
                ' Only the display string is copied into the shared CustomFormat; the incoming
                ' object itself is not kept. The setter then exits before the preset matching
                ' below.
                CustomFormatString = value.DisplayFormat()
                Exit Property
            ElseIf TypeOf (value) Is CurrencyFormat Then
                ' Runs before matching so the currency presets already carry the incoming symbol
                ' when they are compared by serialized form below.
                CurrencySymbol = value.Cast(Of CurrencyFormat)().CurrencySymbol
            End If
            ' Lookup is by exact runtime type, so a subclass of a format type finds no group and
            ' leaves GrupoSeleccionado Nothing.
            GrupoSeleccionado = Me.Grupos.FirstOrDefault(Function(g) g.FormatType Is value?.GetType())
            If GrupoSeleccionado IsNot Nothing Then
                For Each f In GrupoSeleccionado.Formatos
                    ' Entries match by serialized value, not by reference. If no entry matches,
                    ' the group stays selected with its previous entry, and neither the Format
                    ' notification nor the control refresh happens.
                    If f.Format.CronoSerialize() = value.CronoSerialize() Then
                        GrupoSeleccionado.FormatoSeleccionado = f
                        RaisePropertyChanged(NameOf(Format))
                        RefreshControlSelectedFormat()
                        Exit For
                    End If
                Next
            End If
        End Set
    End Property

    Public Sub ChangeFormatGroupVisibility(formatType As Type, isVisible As Boolean)
        Dim viewModel = Grupos.FirstOrDefault(Function(g) g.FormatType = formatType)
        If viewModel IsNot Nothing Then
            viewModel.IsVisible = isVisible
            RaisePropertyChanged(NameOf(VisibleGroups))
        End If
    End Sub

    Public Function GetGroupViewModel(formatType As Type) As FormatTypeViewModel
        Return Grupos.FirstOrDefault(Function(g) g.FormatType = formatType)
    End Function

    Public Sub RefreshCustomFormatString()
        ' Seeds the custom editor with the chosen preset's display string, or Nothing when nothing
        ' is selected, so editing starts from that preset.
        CustomFormatString = GrupoSeleccionado?.FormatoSeleccionado?.Format?.DisplayFormat()
    End Sub

    Public Sub OnListBoxSelectionChanged()
        ' The custom string is refreshed before the control is updated, so when the custom group
        ' is selected the control receives the preset string just copied in.
        RefreshCustomFormatString()
        RefreshControlSelectedFormat()
    End Sub

    Private Sub RefreshControlSelectedFormat()
        If Control IsNot Nothing Then
            Control.Format = Format
        End If
    End Sub

End Class

Public Class FormatTypeViewModel
    Inherits NotifyPropertyChanged

    Private _Nombre As String
    Private _FormatType As Type
    Private _Formatos As IEnumerable(Of Formato)
    Private _FormatoSeleccionado As Formato
    Private _IsVisible As Boolean = True

    Public ReadOnly Property Nombre As String
        Get
            Return _Nombre
        End Get
    End Property

    Public ReadOnly Property FormatType As Type
        Get
            Return _FormatType
        End Get
    End Property

    Public Property Formatos As IEnumerable(Of Formato)
        Get
            Return _Formatos
        End Get
        Set(value As IEnumerable(Of Formato))
            _Formatos = value
            RaisePropertyChanged(NameOf(Formatos))
        End Set
    End Property

    ''' <summary>
    ''' The setter raises no notification; the owning view model raises Format's change itself after
    ''' assigning.
    ''' </summary>
    Public Property FormatoSeleccionado As Formato
        Get
            Return _FormatoSeleccionado
        End Get
        Set(value As Formato)
            _FormatoSeleccionado = value
        End Set
    End Property

    Public Property IsVisible As Boolean
        Get
            Return _IsVisible
        End Get
        Set(value As Boolean)
            _IsVisible = value
        End Set
    End Property

    Public Sub New(type As Type, formatos As IEnumerable(Of Formato))
        _FormatType = type
        _Nombre = type.GetDescription()
        Me.Formatos = formatos
        ' First throws on an empty sequence, so every group needs at least one format.
        Me.FormatoSeleccionado = Me.Formatos.First()
    End Sub

    Public Sub New(type As Type, ejemplo As Object, formatos As IEnumerable(Of IFormat))
        ' Pairs every preset with the same example value. The Select is not materialized, so
        ' Formatos stays a lazy sequence until it is replaced.
        Me.New(type, formatos.Select(Function(f) New Formato(ejemplo, f)))
    End Sub

End Class
End Namespace
