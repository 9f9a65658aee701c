' Runs project SQL and schema operations against either the project's active environment or an
' explicitly given data source. ProjectExecutionOptions collects the project, the mode, the data
' source and the completion callback, and CreateExecutionHandler copies these into a handler whose
' members are read-only, so later changes to the options do not reach it. Most operations first
' call CheckAndNotifyCanExecute, which shows a message and stops when the chosen mode lacks its
' source. The drop operations read metadata from the resolved data source, let the user pick items
' in a selection panel and pass the resulting action to ExecuteInteractive, which opens the
' execution panel with a new engine context.
Imports System.Windows
Imports ValmeZo
Imports Sydadex.Sql
Imports DorsaVel
Imports Sydadex.Etl.View

Public Class ProjectExecutionOptions
	
	''' <summary>
	''' Read only when UseCurrentEnvironment is False; otherwise the project's active environment
	''' supplies the source.
	''' </summary>
	Public Property DataSource As IDataSource
	Public Property Project As Proyecto
	''' <summary>
	''' The constructor does not take this, so it stays Nothing unless it is assigned before
	''' CreateExecutionHandler; ExecuteInteractive passes it to the execution panel.
	''' </summary>
	Public Property OnCompleteAction As Action(Of ExecutionStatus)
	Public Property UseCurrentEnvironment As Boolean
	
	Public Sub New(p As Proyecto, useCurrentEnvironment As Boolean)
		Project = p
		Me.UseCurrentEnvironment = useCurrentEnvironment
	End Sub
	
	''' <summary>
	''' Each call builds a new handler from the property values at that moment.
	''' </summary>
	Public Function CreateExecutionHandler() As ProjectExecutionHandler
		Return New ProjectExecutionHandler(Me)
	End Function
End Class

Public Class ProjectExecutionHandler
	
	Private ReadOnly Property DataSource As IDataSource
	Private ReadOnly Property UseCurrentEnvironment As Boolean
	Private ReadOnly Property Project As Proyecto
	Private ReadOnly OnCompleteAction As Action(Of ExecutionStatus)
	
	Public Sub New(options As ProjectExecutionOptions)
		Project = options.Project
		UseCurrentEnvironment = options.UseCurrentEnvironment
		OnCompleteAction = options.OnCompleteAction
		DataSource = options.DataSource
	End Sub
	
	''' <summary>
	''' Verifica si el proyecto puede ser ejecutado y notifica si no es así</summary>
	Public Function CheckAndNotifyCanExecute() As Boolean
		' For example, with UseCurrentEnvironment True and no active environment, an error box is
		' shown and the result is False. With it False and DataSource Nothing, a plain message box
		' is shown instead. In current-environment mode DataSource is ignored, even when it is
		' Nothing.
		If UseCurrentEnvironment AndAlso Project.EntornoActivo Is Nothing Then
			BoxError(Language.Literals.AnEnvironmentMustBeSelected)
			Return False
			
		ElseIf Not UseCurrentEnvironment AndAlso DataSource Is Nothing Then
			Box(Language.Literals.DataSourceIsNotInformed)
			Return False
			
		Else
			Return True
		End If
	End Function
	
	''' <summary>
	''' Resolves the source by mode; the public operations that use it have already passed the
	''' check, directly or through their callers.
	''' </summary>
	Private Function CurrentDataSource() As IDataSource
		If UseCurrentEnvironment Then
			Return Project.Datasource()
		Else
			Return DataSource
		End If
	End Function
	
	''' <summary>
	''' The overload without arguments takes the connection from the active environment, and the
	''' other binds the context to the explicit source.
	''' </summary>
	Public Function CreateEngineContext() As EngineContext
		If UseCurrentEnvironment Then
			Return Project.CreateEngineContext
		Else
			Return Project.CreateEngineContext(DataSource)
		End If
	End Function

	''' <summary>
	''' Hands both the mode and the explicit source to the project, which decides which of them to
	''' transpile for.
	''' </summary>
	Private Function Transpile(sydadexSql As String) As IEnumerable(Of String)
		Return Project.Transpile(sydadexSql, UseCurrentEnvironment, DataSource)
	End Function
	
	''' <summary>
	''' The check runs again here even when callers have done it, so every path into the execution
	''' panel is guarded.
	''' </summary>
	Public Sub ExecuteInteractive(action As EngineAction)
		If Not CheckAndNotifyCanExecute() Then Exit Sub
		
		Dim engineContext As EngineContext = CreateEngineContext()
		Paneles.PanelEjecucion.Show(action, engineContext, OnCompleteAction)
		
	End Sub
	
	''' <summary>
	''' Transpile runs before the check and its output is not used. The action receives the original
	''' text, no name and the project's strategies file, and ExecuteInteractive repeats the check.
	''' </summary>
	Public Sub ExecuteNonQuery(sydadexSql As String)
		Transpile(sydadexSql)
		If Not CheckAndNotifyCanExecute() Then Exit Sub
		Dim action As New ExecuteTelviZoCodeAction(sydadexSql, Nothing, Project.StrategiesFile)
		ExecuteInteractive(action)
	End Sub
	
	Public Sub ExecuteQuery(sydadexSql As String)
		' ToList forces transpilation before the check. The statements are then joined line by
		' line into one text for the values panel, together with the resolved source.
		Dim transpiled As List(Of String) = Transpile(sydadexSql).ToList
		If Not CheckAndNotifyCanExecute() Then Exit Sub
		Paneles.PanelValores.Show(CurrentDataSource, transpiled.JoinLines)
	End Sub
	
	''' <summary>
	''' Ejecuta muestra el panel de estadísticas para la tabla actual</summary>
	Public Sub ShowStatistics(options As Paneles.PanelDataTableStatisticsOptions)
		If Not CheckAndNotifyCanExecute() Then Exit Sub
		' This writes the engine context into the caller's options object before the dialog opens.
		options.EngineContext = CreateEngineContext()
		Paneles.PanelDataTableStatistics.ShowDialog(options)
	End Sub
	
	''' <summary>
	''' Ejecuta el borrado de las tablas seleccionadas por el usuario</summary>
	Public Sub DropTables()
		If Not CheckAndNotifyCanExecute() Then Exit Sub
		
		' Nothing means the lookup failed and its message has already been shown, so the operation
		' stops without another prompt.
		Dim tablas As IEnumerable(Of TableInfo) = TryGetAllTablesInfo()
		If tablas Is Nothing Then Exit Sub
		
		DropTables(tablas)
	End Sub
	
	Public Sub DropTables(tables As IEnumerable(Of TableInfo))
		' A Nothing list does nothing. The check repeats here because this overload can be called
		' directly with a prepared list.
		If tables Is Nothing OrElse Not CheckAndNotifyCanExecute() Then Exit Sub
		'No necesitamos verificar que la lista esté completa ya que el SelectTables lo hace
		Dim selectedTables As IEnumerable(Of TableInfo) = SelectTables(tables)
		' IsNullOrEmpty covers both a cancelled selection and one with no items chosen.
		If selectedTables.IsNullOrEmpty Then Exit Sub
		
		ExecuteInteractive(New DropMultipleTablesAction(selectedTables))
		
	End Sub
	
	''' <summary>
	''' Ejecuta la generación del script de creación de las tablas filtradas por el usuario</summary>
	Public Sub GenerateCreateTablesScript(availableTables As IEnumerable(Of TableInfo))
		' Views are filtered out, so the script covers only tables. It is built through
		' ExecuteLongFunction and shown read-only, with copying and saving allowed.
		Dim selectedTables As IEnumerable(Of TableInfo) = SelectTables(availableTables.Where(Function(t) Not t.IsView))
		If selectedTables.IsNullOrEmpty Then Exit Sub
		Paneles.PanelSydadexSql.ShowDialog(SydadexApplication.ExecuteLongFunction(Function() selectedTables.CreateTablesSydadexSql), New Paneles.PanelSydadexSqlOptions With {.IsReadOnly = True, .AllowCopy = True, .AllowSaveFile = True})
	End Sub
	
	''' <summary>
	''' Hace que el usuario filtre el origen de información</summary>
	Public Function SelectTables(availableTables As IEnumerable(Of TableInfo)) As IEnumerable(Of TableInfo)
		If availableTables Is Nothing OrElse Not CheckAndNotifyCanExecute() Then Return Nothing
		' The item template is looked up in the DorsaVel resource dictionary under the TableInfo
		' type as its key.
		Dim dataTemplate As Object = New ResourceDictionary() With {.Source = New Uri("pack://application:,,,/DorsaVel;component/Themes/TableInfoItemTemplate.xaml", UriKind.Absolute)}(GetType(TableInfo))
		Return Paneles.PanelSeleccionObjeto.SelectMultipleResultOrDefaultSelected(New Paneles.PanelSeleccionObjetoOptions(Of TableInfo)(availableTables) With {.Title = Language.Literals.SelectTheTablesToDelete, .ItemTemplate = dataTemplate, .ShowAllItem = True})
	End Function
	
	''' <summary>
	''' Ejecuta el borrado de los procedimientos seleccionados por el usuario</summary>
	Public Sub DropRoutines()
		If Not CheckAndNotifyCanExecute() Then Exit Sub
		
		Dim routines As IEnumerable(Of RoutineInfo) = TryGetAllRoutinesInfo()
		If routines Is Nothing Then Exit Sub
		
		Dim dataTemplate As Object = New ResourceDictionary() With {.Source = New Uri("pack://application:,,,/DorsaVel;component/Themes/RoutineInfoItemTemplate.xaml", UriKind.Absolute)}(GetType(RoutineInfo))
		' The same pick-then-run flow as for tables, with the template keyed by RoutineInfo.
		Dim selectedRoutines As IEnumerable(Of RoutineInfo) = Paneles.PanelSeleccionObjeto.SelectMultipleResultOrDefaultSelected(New Paneles.PanelSeleccionObjetoOptions(Of RoutineInfo)(routines) With {.Title = Language.Literals.SelectTheProceduresToDelete, .ItemTemplate = dataTemplate, .ShowAllItem = True})
		If selectedRoutines.IsNullOrEmpty Then Exit Sub
		
		ExecuteInteractive(New DropMultipleRoutinesAction(selectedRoutines))
	End Sub
	
	Public Sub DropTableIndexes(instruccion As TableStatementInfo)
		If Not CheckAndNotifyCanExecute() Then Exit Sub
		'Obtiene las claves actuales de la tabla
		Dim lClaves As IEnumerable(Of TableIndex) = Nothing
		Try
			' NameToIdentifier is used for the lookup, while MainIdentifier below names the table
			' to change.
			Dim id As IIdentifier = instruccion.NameToIdentifier 'Para no obtener el nombre temporal
			lClaves = CurrentDataSource.GetTableInfo(id).GetIndexes
		Catch ex As Exception
			' On failure the message is shown and lClaves stays Nothing, so the call below returns
			' without showing a panel.
			Box(String.Format(Language.Literals.ItWasNotPossibleToObtainTheKeyListOfTableParameter, instruccion.NameInvariant), ex)
		End Try
		
		' This goes through the statement's own project handler, not this instance, with nothing
		' preselected.
		instruccion.Project.ExecutionHandler.DropTableIndexes(instruccion.MainIdentifier, lClaves, False)
		
	End Sub
	
	''' <summary>
	''' Ejecuta el borrado de las claves seleccionadas por el usuario</summary>
	Public Sub DropTableIndexes(table As IIdentifier, availableIndexes As IEnumerable(Of TableIndex), Optional selectAll As Boolean = False)
		If availableIndexes Is Nothing OrElse Not CheckAndNotifyCanExecute() Then Exit Sub
		Dim opt As New Paneles.PanelSeleccionObjetoOptions(Of TableIndex)(availableIndexes)
		
		Dim resultSelect As PanelResult(Of IEnumerable(Of TableIndex))
		opt.Title = Language.Literals.SelectTheIndexesToDelete
		opt.StartSize = New Size(450, 350)
		opt.DisplayTextPath = "Name"
		opt.ImagePath = "/Resources/img/16x16/key_db_blue.png"
		' Primary indexes get their own icon through the IsPrimary selector; every other index
		' uses ImagePath.
		opt.ImageSelectors = {New KeyValuePair(Of String, String)(NameOf(TableIndex.IsPrimary), "/Resources/img/16x16/icon_databasecolumnpk.png") _
		}
		opt.ShowAllItem = True
		
		If selectAll Then
			' With selectAll, every index starts out checked, and the user can still clear items
			' before accepting.
			opt.SelectedItems = availableIndexes
		End If
		
		resultSelect = Paneles.PanelSeleccionObjeto.SelectMultiple(opt)
		
		' The drop runs only when the panel is accepted with at least one index; cancelling or
		' accepting an empty selection does nothing.
		If resultSelect.IsAccepted AndAlso resultSelect.Value.IsNotNullOrEmpty Then
			ExecuteInteractive(New DropTableIndexesAction(table, resultSelect.Value))
		End If
		
	End Sub
	
	''' <summary>
	''' Ejecuta el borrado de las columnas seleccionadas de la table especificada</summary>
	Public Sub DropTableColumns(table As TableStatementInfo)
		' TryGetColumnsInfo reaches TryGetTableInfo, which performs the execution check and shows
		' any lookup error.
		Dim availableColumns As IEnumerable(Of ColumnInfo) = TryGetColumnsInfo(table)
		If availableColumns Is Nothing Then Exit Sub
		Dim selectedColumns As IEnumerable(Of ColumnInfo) = Paneles.PanelSeleccionObjeto.SelectMultipleResultOrDefaultSelected(New Paneles.PanelSeleccionObjetoOptions(Of ColumnInfo)(availableColumns) With {.Title = Language.Literals.SelectTheColumnsToDelete, .ImagePath = "pack://application:,,,/DorsaVel;component/Resources/img/16x16/db_field.png", .DisplayTextPath = NameOf(ColumnInfo.ColumnName), .ShowAllItem = True})
		If selectedColumns.IsNullOrEmpty() Then Exit Sub
		ExecuteInteractive(New DropTableColumnsAction(selectedColumns))
	End Sub
	
	Public Sub DropTableConstraints(instruccion As TableStatementInfo)
		If Not CheckAndNotifyCanExecute() Then Exit Sub
		'Obtiene las claves actuales de la tabla
		Dim lClaves As IEnumerable(Of TableConstraint) = Nothing
		Try
			Dim id As IIdentifier = instruccion.NameToIdentifier 'Para no obtener el nombre temporal
			lClaves = CurrentDataSource.GetTableInfo(id).GetConstraints
		Catch ex As Exception
			Box(String.Format(Language.Literals.ItWasNotPossibleToObtainTheKeyListOfTableParameter, instruccion.NameInvariant), ex)
		End Try
		
		' Nothing passed for the Boolean selectAll becomes False in VB, so nothing is preselected.
		DropTableConstraints(instruccion.MainIdentifier, lClaves, Nothing)
		
	End Sub
	
	''' <summary>
	''' Ejecuta el borrado de las claves seleccionadas por el usuario</summary>
	Public Sub DropTableConstraints(table As IIdentifier, availableConstraints As IEnumerable(Of TableConstraint), Optional selectAll As Boolean = False)
		If availableConstraints Is Nothing OrElse Not CheckAndNotifyCanExecute() Then Exit Sub
		' Primary keys are removed before the panel is shown, so they cannot be chosen for
		' deletion. ToList fixes the filtered list, which the selectAll preselection then reuses.
		availableConstraints = availableConstraints.Where(Function(c) Not c.IsPrimaryKey).ToList
		Dim opt As New Paneles.PanelSeleccionObjetoOptions(Of TableConstraint)(availableConstraints)
		
		Dim resultSelect As PanelResult(Of IEnumerable(Of TableConstraint))
		opt.Title = Language.Literals.SelectTheKeysToDelete
		opt.StartSize = New Size(450, 350)
		opt.DisplayTextPath = "Name"
		opt.ImagePath = "/Resources/img/16x16/key_db_blue.png"
		opt.ImageSelectors = {New KeyValuePair(Of String, String)(NameOf(TableConstraint.IsPrimaryKey), "/Resources/img/16x16/icon_databasecolumnpk.png") _
			, New KeyValuePair(Of String, String)(NameOf(TableConstraint.IsForeignKey), "/Resources/img/16x16/key_db.png") _
		}
		opt.ShowAllItem = True
		
		If selectAll Then
			opt.SelectedItems = availableConstraints
		End If
		
		resultSelect = Paneles.PanelSeleccionObjeto.SelectMultiple(opt)
		
		If resultSelect.IsAccepted AndAlso resultSelect.Value.IsNotNullOrEmpty Then
			' Unlike the index overload, this runs through Project.ExecuteInteractive rather than
			' this handler's own method.
			Project.ExecuteInteractive(New DropTableConstraintsAction(table, resultSelect.Value))
		End If
	End Sub

	''' <summary>
	''' Any exception becomes a shown message and a Nothing result, which callers treat as a signal
	''' to stop.
	''' </summary>
	Private Function TryGetAllRoutinesInfo() As IEnumerable(Of RoutineInfo)
		Try
			Return CurrentDataSource.GetRoutinesInfo
		Catch ex As Exception
			Box(Language.Literals.ItWasNotPossibleToObtainTheProcedureListFromDatabase, ex)
			Return Nothing
		End Try
	End Function
	Public Function TryGetAllTablesInfo() As IEnumerable(Of TableInfo)
		Try
			Return CurrentDataSource.GetTablesInfo
		Catch ex As Exception
			Box(Language.Literals.ItWasNotPossibleToObtainTheTableListFromDatabase, ex)
			Return Nothing
		End Try
	End Function
	
	''' <summary>
	''' Returns Nothing both when the check fails and when the lookup throws.
	''' </summary>
	Public Function TryGetTableInfo(t As TableOrViewStatementInfo) As TableInfo
		If Not CheckAndNotifyCanExecute() Then Return Nothing
		Try
			Return CurrentDataSource.GetTableInfo(t.MainIdentifier)
		Catch ex As Exception
			Box(String.Format(Language.Literals.ItWasNotPossibleToObtainTheTableInformationOfParameter, t.MainIdentifier.FullName), ex)
			Return Nothing
		End Try
	End Function
	
	Public Function TryGetColumnsInfo(t As TableOrViewStatementInfo) As IEnumerable(Of ColumnInfo)
		Return TryGetTableInfo(t).TryGetColumns
	End Function
	
	''' <summary>
	''' This does not call the check, and exceptions from the source reach the caller.
	''' </summary>
	Public Function GetDbInfo() As DbInfo
		Return CurrentDataSource.GetCurrentDbInfo
	End Function
	
End Class
