' Adds helpers, for any WPF element, that reach the main window and its view model, open files in
' the editor and build context commands for identifiers. The AbrirEnEditor overloads narrow a
' statement, a StatementInfo or a location down to a file and an optional line, and all of them
' end in MainViewModel.AbrirFichero. For popup menus, an identifier is first looked up in the
' project. If the lookup fails, dotted text gets generic commands that query, count, show
' statistics or drop the object.
Imports System.Windows
Imports ValmeZo
Imports DorsaVel
Imports DorsaVel.Paneles

Namespace View
Module ExtensionesDeTabla

    ''' <summary>
    ''' The element is ignored; the result is always the application's current main window.
    ''' </summary>
    <Runtime.CompilerServices.Extension>
    Public Function MainWindow(ele As FrameworkElement) As MainWindow
        Return SydadexApplication.Current.MainWindow
    End Function

    <Runtime.CompilerServices.Extension>
    Public Function MainViewModel(ele As FrameworkElement) As MainViewModel
        ' Returns Nothing when there is no main window.
        Return ele.MainWindow?.MainViewModel
    End Function

    <Runtime.CompilerServices.Extension>
    Friend Sub AbrirEnEditor(desde As FrameworkElement, instruccion As Sql.IStatement)
        ' A null statement is ignored without error, and the same holds for the overloads below.
        If instruccion Is Nothing Then Exit Sub
        AbrirEnEditor(desde, instruccion.Location)
    End Sub
    <Runtime.CompilerServices.Extension>
    Friend Sub AbrirEnEditor(desde As FrameworkElement, instruccion As StatementInfo)
        If instruccion Is Nothing Then Exit Sub
        ' When the statement has no location, the line is Nothing and the file opens without going
        ' to a line.
        AbrirEnEditor(desde, instruccion.SydadexFile, instruccion.Location?.LineNumber)
    End Sub
    <Runtime.CompilerServices.Extension>
    Friend Sub AbrirEnEditor(desde As FrameworkElement, location As Sql.Location)
        If location Is Nothing Then Exit Sub
        AbrirEnEditor(desde, location.File, location.LineNumber)
    End Sub
    <Runtime.CompilerServices.Extension>
    Friend Sub AbrirEnEditor(desde As FrameworkElement, file As IO.FileInfo)
        ' Passing Nothing as the line opens the file without positioning the cursor.
        AbrirEnEditor(desde, file, Nothing)
    End Sub
    <Runtime.CompilerServices.Extension>
    Friend Sub AbrirEnEditor(desde As FrameworkElement, file As SydadexFile)
        AbrirEnEditor(desde, file, Nothing)
    End Sub
    <Runtime.CompilerServices.Extension>
    Friend Sub AbrirEnEditor(desde As FrameworkElement, file As SydadexFile, numLinea As Integer?)
        desde.MainViewModel.AbrirFichero(file, numLinea)
    End Sub
    <Runtime.CompilerServices.Extension>
    Friend Sub AbrirEnEditor(desde As FrameworkElement, file As IO.FileInfo, numLinea As Integer?)
        desde.MainViewModel.AbrirFichero(file, numLinea)
    End Sub

    <Runtime.CompilerServices.Extension>
    Public Function FindEditor(desde As FrameworkElement, file As IO.FileInfo) As TabBase
        ' Returns Nothing if either the main window or its CodeView is missing.
        Return desde.MainWindow?.CodeView?.BuscarEditor(file)
    End Function
    <Runtime.CompilerServices.Extension>
    Public Sub AddDefaultInstructionCommandsToPopUp(desde As FrameworkElement, executionOptions As ProjectExecutionOptions, popUp As DevExpress.Xpf.Bars.PopupMenu, idText As String)
        ' The commands are turned into bar items and appended after any items the popup already
        ' has.
        popUp.Items.AddRange(CreateDefaultInstructionCommands(desde, executionOptions, idText).CreateBarItems)
    End Sub
    <Runtime.CompilerServices.Extension>
    Public Function CreateDefaultInstructionCommands(from As FrameworkElement, executionOptions As ProjectExecutionOptions, identifierText As String) As IEnumerable(Of Wpf.Comando)
        ' A project statement takes priority, so a name the project knows gets its own commands
        ' even if it contains a dot.
        Dim statement = executionOptions.Project.Buscar(identifierText)
        If statement IsNot Nothing Then
            Return statement.Comandos(executionOptions)
        ElseIf Not identifierText.IsNullOrEmpty AndAlso identifierText.Contains(".") Then
            Return CreateDefaultTextCommands(from, executionOptions, identifierText)
        End If
        ' Text that is empty, has no dot or is unknown produces an empty sequence.
        Return {}
    End Function
    Private Function ExecuteQueryCommand(executionOptions As ProjectExecutionOptions, titulo As String, sql As String, Optional icon As System.Windows.Media.Imaging.BitmapImage = Nothing)
        ' The handler is created inside the lambda, so each click gets a fresh handler from the
        ' current options.
        Return New Wpf.Comando(titulo, Sub(x) executionOptions.CreateExecutionHandler.ExecuteQuery(sql)) With {.Icono = icon}
    End Function
    Private Function ExecuteNonQueryCommand(executionOptions As ProjectExecutionOptions, titulo As String, sql As String)
        Return New Wpf.Comando(titulo, Sub(x) executionOptions.CreateExecutionHandler.ExecuteNonQuery(sql))
    End Function
    Public Iterator Function CreateDefaultTextCommands(from As FrameworkElement, executionOptions As ProjectExecutionOptions, text As String) As IEnumerable(Of Wpf.Comando)
        ' The query and statistics commands use the parsed identifier, while the DROP commands
        ' below format the original text.
        Dim identifier = text.ToIdentifier
        Yield ExecuteQueryCommand(executionOptions, Literals.ShowValues, identifier.SelectAllSql, Recursos.BitmapImage("/Resources/img/16x16/view.png"))
        ' Same query as the first command but limited to the first 1000 rows.
        Yield ExecuteQueryCommand(executionOptions, Literals.ShowValuesParenthesesOnlyThousandRows, identifier.SelectTopSql(1000), Recursos.BitmapImage("/Resources/img/16x16/view.png"))
        Yield ExecuteQueryCommand(executionOptions, Literals.CountValues, identifier.SelectCountSql)
        Yield New Wpf.Comando(Literals.ShowStatistics, Sub(x) executionOptions.CreateExecutionHandler.ShowStatistics(New PanelDataTableStatisticsOptions With {.TableName = identifier.FullName})) With {.Icono = Recursos.BitmapImage("/Resources/img/16x16/document_pulse.png")}
        ' A Nothing entry separates the read-only commands from the DROP commands.
        Yield Nothing
        ' Each DROP command runs as a non-query when it is invoked; building the list runs
        ' nothing.
        Yield ExecuteNonQueryCommand(executionOptions, "DROP TABLE", String.Format(Literals.DropTableParameter, text))
        Yield ExecuteNonQueryCommand(executionOptions, "DROP VIEW", String.Format(Literals.DropViewParameter, text))
        Yield ExecuteNonQueryCommand(executionOptions, "DROP PROCEDURE", String.Format(Literals.DropProcedureParameter, text))
    End Function

End Module
End Namespace
