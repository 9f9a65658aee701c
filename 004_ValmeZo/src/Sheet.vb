Imports Crono.Sql

''' <summary>
''' Representa cada una de las pestañas que pueden existir en un informe.
''' </summary>
Partial Public Class Sheet
	Implements ISheet
	Public Property Guid As String Implements ISheet.Guid, IArtifactBase.Guid
	''' <summary>
	''' Refresca el identificador de la estructura
	''' </summary>
	Friend Sub RefreshGuid()
		Guid = Maths.CreateGuid(8)
	End Sub


	Private _PropagationMode As PropagationMode

	Public Property PropagationMode As PropagationMode Implements ISheet.PropagationMode
		Get
			' A stored zero means the mode was never set, so it reads as LeftToRight while the
			' field itself stays at zero.
			If _PropagationMode = 0 Then Return PropagationMode.LeftToRight
			Return _PropagationMode
		End Get
		Set(value As PropagationMode)
			_PropagationMode = value
		End Set
	End Property

	Public Property Image As IImageBytes Implements ISheet.Image
	Public Property Layout As Layout Implements ISheet.Layout

		Get
			Return _Layout
		End Get
		Set(value As Layout)
			_Layout = value
			' Assigning a layout rebuilds Paneles at once, so Paneles must already exist and the
			' new layout must not be Nothing.
			UpdatePanelsFromLayout()
		End Set
	End Property

	Public Event NameChanged()

	Public Property Nombre As String Implements IArtifactBase.Name
		Get
			Return _Name
		End Get
		Set(value As String)
			_Name = value
			' This is raised on every assignment, even when the name is unchanged.
			RaiseEvent NameChanged()
		End Set
	End Property
	Private Property _IsVisible As Boolean Implements ISheet.IsVisible

	''' <summary>
	''' Only one sheet of a report is shown at a time; changing it raises IsVisibleChanged.
	''' </summary>
	<NoSerialize>
	Public Property EsVisible As Boolean
		Get
			Return _IsVisible
		End Get
		Set(value As Boolean)
			If value <> _IsVisible Then
				_IsVisible = value
				RaiseEvent IsVisibleChanged()
			End If
		End Set
	End Property

	Public Event IsVisibleChanged()


	Public Property Predicates As ISydadexConsulta Implements ISheet.Predicates
		Get
			Return Nothing
		End Get
		Set(value As ISydadexConsulta)
			If value IsNot Nothing Then
				' A Nothing value is ignored and keeps the current predicates. The dashboard is
				' read from Report at assignment time, so it is Nothing if Report is not set yet.
				Predicados = New MultiPredicate(value) With {.ParameterDependent = Me.Dashboard}
			End If
		End Set
	End Property
	Private Property SheetPredicates As IEnumerable(Of IQueryPredicateBase) Implements ISheet.SheetPredicates
		Get
			Return Nothing
		End Get
		Set(value As IEnumerable(Of IQueryPredicateBase))
			' Unlike Predicates, this setter does not skip Nothing and always replaces the
			' predicates.
			Predicados = New MultiPredicate(value) With {.ParameterDependent = Me.Dashboard}
		End Set
	End Property
	Friend Predicados As MultiPredicate

	''' <summary>
	''' A new sheet gets its own guid, an empty layout and no panels nor predicates.
	''' </summary>
	Public Sub New()
		RefreshGuid()
		Paneles = New List(Of DataPanel)
		Predicados = New MultiPredicate
		_Layout = New Layout
	End Sub

	Sub New(r As Report)
		Me.New
		Me.Report = r
	End Sub

	''' <summary>
	''' Colección de paneles que contiene
	''' </summary>
	Public Property Paneles As List(Of DataPanel)

	''' <summary>
	''' Parámetro al que pertenece
	''' </summary>
	Public ReadOnly Property Dashboard As Dashboard
		Get
			' This is Nothing while the sheet has no report.
			Return Report?.Dashboard
		End Get
	End Property

	Public Property Report As Report
	Private Property ISheet_Report As IReport Implements ISheet.Report
		Get
			Return Report
		End Get
		Set(value As IReport)
			Throw New NotImplementedException
		End Set
	End Property

	Private Property Panels As IEnumerable(Of IPanel) Implements ISheet.Panels
		Get
			Return Paneles
		End Get
		Set(value As IEnumerable(Of IPanel))
			Throw New NotImplementedException
		End Set
	End Property

	''' <summary>
	''' Consultas que se deberían ejecutar para generar la pestaña
	''' </summary>
	Public ReadOnly Property CronoSqlRequests As IEnumerable(Of CronoSqlExecutionRequest)
		Get
			' This is evaluated lazily, so it reflects the panels present when it is enumerated.
			Return Paneles.SelectMany(Function(p) p.SydadexSqlRequests)
		End Get
	End Property

	''' <summary>
	''' Las diseñadores podrán escribir su documentación en este campo
	''' </summary>
	Public Property Documentation As String Implements ISheet.Documentation

	Private _Layout As Layout
	Private _Name As String
	Private Initialized As Boolean

	''' <summary>
	''' Crea un panel nuevo, reservando un Identificador, y lo añade a la colección de paneles de la pestaña.
	''' </summary>
	Public Function NuevoPanel() As DataPanel
		Dim p As New DataPanel(Me)
		_Paneles.Add(p)
		' The panel is also placed in the layout, which is what the sheet's file keeps of its panels.
		_Layout.Items = _Layout.Items.ConcatOne(New Layout With {.Orientation = LayoutOrientation.Terminal, .DataPanel = p}).ToList
		Return p
	End Function

	''' <summary>
	''' Crea un panel nuevo, reservando un identificador, establece su consulta, y lo añade a la pestaña. 
	''' </summary>
	Public Function NuevoPanel(sql As String) As DataPanel
		Dim p As DataPanel = NuevoPanel()
		' Report and its Dashboard must be set, since the catalog comes from the dashboard.
		p.Consulta = New Query(Dashboard.Catalogo, sql)
		Return p
	End Function

	''' <summary>
	''' Crea una copia idéntica de esta pestaña, con sus paneles, manteniendo el mismo informe al que pertenece.
	''' </summary>
	Public Function Copiar() As Sheet
		Return Report.CopySheet(Me)
	End Function


	Friend Sub Initialize(catalog As ICommonCatalog, parentReport As IReport)
		' Initialization is one-time, and a second call throws with the sheet name in the message.
		If Initialized Then Throw New CronoException(String.Format(Language.Literals.TheSheetParameterHasAlreadyBeenInitialized, Nombre))
		Me.Report = CType(parentReport, Report)
		' Panels are taken from the layout, not from Paneles, so Layout must be set before this
		' call.
		For Each panel In Layout.DataPanels
			panel.Initialize(Me, catalog)
		Next
		' This is set only after every panel is initialized, so if a panel throws, the sheet stays
		' marked as not initialized.
		Initialized = True
	End Sub


	Friend Sub UpdateCatalogOnChildren()
		Predicados.Catalog = Report?.Catalog
	End Sub

	''' <summary>
	''' Deselecciona todo lo seleccionado por el usuario en los paneles que contiene
	''' </summary>
	Public Sub ClearSelection()
		Dim hayseleccion As Boolean = False
		For Each p In Paneles
			hayseleccion = hayseleccion OrElse p.TieneSeleccion
			p.ClearSelection()
		Next
		' Pending panels run once, after every selection is cleared, not once per panel.
		Report.ExecutePendingPanels()
	End Sub


	Public Sub UpdatePanelsFromLayout()
		Paneles.Clear()
		For Each p In Layout.DataPanels.ToList
			Paneles.Add(p)
		Next
		' This is skipped while the sheet has no report.
		If Report IsNot Nothing Then Report.ExecutePendingPanels()
	End Sub

	''' <summary>
	''' Elimina esta pestaña de su parámetro
	''' </summary>
	Public Sub Eliminar()
		' Removing a sheet that is not in the report does nothing.
		If Report.Sheets.Contains(Me) Then
			' The affecting predicates are captured while the sheet is still part of the report.
			PredicatesThatAffectsMe = Report.PredicatesThatAffects(Me).ToList
			Report.Sheets.Remove(Me)
		End If
	End Sub

	''' <summary>
	''' Devuelve True si la pestaña ha sido documentada
	''' </summary>
	Public Function IsDocumented() As Boolean Implements ISheet.IsDocumented
		Return Documentation.IsNotNullOrEmpty
	End Function

	''' <summary>
	''' Devuelve la documentación del panel
	''' </summary>
	Public Function ReadDocumentation() As String Implements ISheet.ReadDocumentation
		Return Documentation
	End Function

	Public Sub WriteDocumentation(text As String) Implements ISheet.WriteDocumentation
		Documentation = text
	End Sub

	Public Function DocumentationParent() As IDocumentableTreeItemContainer Implements ISheet.DocumentationParent
		Return Report
	End Function

	Friend PredicatesThatAffectsMe As IEnumerable(Of PredicateBase)
End Class
