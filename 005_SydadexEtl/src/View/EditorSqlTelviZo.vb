' Provides a SQL editor that is aware of a project and attached to it through two dependency
' properties, Project and ExecutionOptions. F12 looks up the word under the caret in the project
' and opens it. The context menu offers commands for the statement or code block at the click
' position, depending on the parser scheme. Every command resolves its execution handler through
' ValidExecutionOptions at the moment it runs, so without a Project the menu gains no extra items
' and the F12 lookup returns nothing.
Imports System.Windows
Imports System.Windows.Input
Imports ValmeZo
Imports ValmeZo.Language
Imports DorsaVel
Imports DorsaVel.Controls
Imports Sydadex.Sql

Namespace View
	''' <summary>
	''' Bloque de código que en lugar de Sql ETL genérico asume instrucciones TelviZo
	''' </summary>
	Public Class EditorSqlTelviZo
		Inherits EditorSydadexSQL

		''' <summary>
		''' A run of this many consecutive empty lines ends the block scan in either direction.
		''' </summary>
		Private Const MaxBlockLineBreaks As Integer = 3

		Public Shared ReadOnly ProjectProperty As DependencyProperty = _
			DependencyProperty.Register("Project", GetType(Proyecto), GetType(EditorSqlTelviZo))

		Public Property Project As Proyecto
			Set(ByVal value As Proyecto)
				SetValue(ProjectProperty, value)
			End Set
			Get
				Return DirectCast(GetValue(ProjectProperty), Proyecto)
			End Get
		End Property

		Public Shared ReadOnly ExecutionOptionsProperty As DependencyProperty = _
			DependencyProperty.Register("ExecutionOptions", GetType(ProjectExecutionOptions), GetType(EditorSqlTelviZo))

		Public Property ExecutionOptions As ProjectExecutionOptions
			Set(ByVal value As ProjectExecutionOptions)
				SetValue(ExecutionOptionsProperty, value)
			End Set
			Get
				Return DirectCast(GetValue(ExecutionOptionsProperty), ProjectExecutionOptions)
			End Get
		End Property

		''' <summary>
		''' En el editor de sql telviZo solo tratamos como separadores punto y comas y bloques //
		''' </summary>
		Public Sub New()
			MyBase.New()
			' Removing both characters from DelimiterString stops Lines from treating '@' and '#'
			' as word delimiters in this editor.
			Lines.DelimiterString = Lines.DelimiterString.Replace("@", String.Empty).Replace("#", String.Empty) 'el delimitador @ del SQL Normal, aquí no lo chafará
		End Sub

		Protected Overrides Sub OnPreviewKeyDown(ByVal e As System.Windows.Input.KeyEventArgs)
			' The event is not marked handled, so the base editor still processes F12 after the
			' lookup.
			If e.Key = Key.F12 Then
				Dim id As StatementInfo = IdentificadorEnLaPosicion(Me.Position)
				If id IsNot Nothing Then
					Me.AbrirEnEditor(id)
				End If
			End If
			MyBase.OnPreviewKeyDown(e)
		End Sub

		Private Function ValidExecutionOptions() As ProjectExecutionOptions
			' Falls back to the project's default options when ExecutionOptions is null, which
			' requires Project to be set in that case.
			Return ExecutionOptions.IfIsNull(
				Function() Project.DefaultExecutionOptions())
		End Function

		Protected Overrides Sub OnPreparePopupMenu(ByVal menuInfo As EditorPopupMenuInfo)
			If Project IsNot Nothing Then
				If ParserScheme = SydadexSqlEditorParserScheme.SydadexSQL Then
					' Miramos si estamos sobre un identificador
					ExtensionesDeTabla.AddDefaultInstructionCommandsToPopUp(Me, ValidExecutionOptions(), menuInfo.Menu, menuInfo.Text)
					' A block is built only when the default instruction commands added nothing to
					' the menu.
					If menuInfo.Menu.Items.Count = 0 Then
						' Parses the whole editor text from index 0, with the clicked line passed
						' as Y + 1.
						Dim bloque As New EtlCodeBlock(Me.Text, 0, menuInfo.Position.Y + 1, Project)
						' If nothing parses, a narrower block is cut out around the click
						' position, bounded by blank-line runs.
						If bloque.Instructions Is Nothing Then
							bloque = FindCodeBlockBetweenLineBreaksAt(menuInfo.Position)
						End If
						'Añadimos los comandos para operar con las instrucciones
						For Each comando In GetCodeBlockCommands(bloque)
							menuInfo.Menu.Items.Add(DXFunctions.CrearBarItem(comando))
						Next
					End If
					'Añadimos la opción de insertar snippets
					If menuInfo.Text.IsNullOrEmpty AndAlso Not Project.Reports.IsNullOrEmpty Then
						Dim snippets = From rep In Project.Reports Select New Comando(rep.Name, Sub() Me.Source.InsertBlock(rep.SydadexSql.Lines().ToArray(), True, False))
						Dim comandoSnippets As New Comando(Literals.InsertCodeSnippet, snippets) With {.Icono = Recursos.BitmapImage("/Resources/img/16x16/text_code_colored.png")}
						menuInfo.Menu.Items.Add(DXFunctions.CrearBarItem(comandoSnippets))
					End If
				ElseIf ParserScheme = SydadexSqlEditorParserScheme.Markdown Then
					' In Markdown mode, commands come from the code block found at the click
					' position, and only when that block's code is non-empty.
					Dim bloque As CodeBlock = DorsaVel.ExtensionesDeString.FindMarkdownCodeBlockAt(Me.Text, menuInfo.Position)
					If bloque?.Code.IsNotNullOrEmpty Then
						For Each comando As DorsaVel.Comando In GetCodeBlockCommands(bloque)
							menuInfo.Menu.Items.Add(DXFunctions.CrearBarItem(comando))
						Next
					End If
				End If
			End If
			' The base menu items are always added after the ones added here.
			MyBase.OnPreparePopupMenu(menuInfo)
		End Sub

		''' <summary>
		''' A code block whose statements come from the project's parser, materialized into a list.
		''' </summary>
		Private Class EtlCodeBlock
			Inherits CodeBlock
			Private ReadOnly Project As Proyecto

			Public Sub New(code As String, startIndex As Integer, currentLine As Integer, p As Proyecto)
				MyBase.New(code, startIndex, currentLine)
				Me.Project = p
			End Sub

			Protected Overrides Function GenerateInstructions() As IEnumerable(Of IStatement)
				Return Project.GetInstructions(Code, True).ToList()
			End Function
		End Class

		Private Function FindCodeBlockBetweenLineBreaksAt(ByVal point As System.Drawing.Point) As CodeBlock
			Dim bloque As New List(Of String)
			Dim index = point.Y
			Dim lineBreaks = 0
			While index >= 0 AndAlso lineBreaks < MaxBlockLineBreaks 'Miramos si esta en un bloque vacio
				Dim linea = Lines(index)
				bloque.Insert(0, linea)
				If linea.IsNullOrEmpty OrElse linea = vbCrLf Then
					lineBreaks += 1
				Else
					lineBreaks = 0
				End If
				index -= 1
			End While
			' In that example desde = 4, so the cursor is the fourth collected line, and hasta = 2
			' is the first line of the block.
			Dim desde As Integer = bloque.Count, hasta = index + 1
			' Trailing blank lines already collected count toward the downward limit, so a cursor
			' on a blank line needs fewer blanks below it to end the scan.
			lineBreaks = bloque.TakeWhileFromEnd(Function(line) line.IsNullOrEmpty OrElse line = vbCrLf).Count
			index = point.Y + 1
			While index < Lines.Count AndAlso lineBreaks < MaxBlockLineBreaks 'Miramos si esta en un bloque vacio
				Dim linea = Lines(index)
				bloque.Add(linea)
				If linea.IsNullOrEmpty OrElse linea = vbCrLf Then
					lineBreaks += 1
				Else
					lineBreaks = 0
				End If
				index += 1
			End While

			Return New EtlCodeBlock(String.Join(vbCrLf, bloque), hasta, desde, Project)
		End Function

		Private Function IdentificadorEnLaPosicion(point As System.Drawing.Point) As StatementInfo
			' Looks up the text at the point in the project, or returns Nothing when there is no
			' project.
			Return If(Project Is Nothing, Nothing, Project.Buscar(GetTextAt(point)))
		End Function

		''' <summary>
		''' Execute and Show diagram are yielded for every statement; CREATE PROCEDURE adds a drop
		''' command, and SELECT adds the query, preview, count and statistics commands.
		''' </summary>
		Protected Overrides Iterator Function GetInstructionCommands(ByVal i As IStatement, ByVal containerCodeBlock As CodeBlock) As IEnumerable(Of DorsaVel.Comando)
			Yield New Comando(Literals.Execute, Sub() ValidExecutionOptions.CreateExecutionHandler.ExecuteNonQuery(i.SydadexSql))
			If i.Type = InstructionType.CreateProcedure Then
				' Builds the DROP from the statement's main identifier full name rather than from
				' its text.
				Yield New Comando("DROP PROCEDURE", Sub() ValidExecutionOptions.CreateExecutionHandler.ExecuteNonQuery($"DROP PROCEDURE {i.MainIdentifier.FullName}"))
			ElseIf i.Type = InstructionType.[Select] Then
				Yield New Comando(Literals.ShowValues, Sub() ValidExecutionOptions.CreateExecutionHandler.ExecuteQuery(i.SydadexSql)) With {
					.Icono = Recursos.BitmapImage("/Resources/img/16x16/view.png")}
				' Wrapping the statement as a derived table aliased T lets any SELECT be limited
				' to 1000 rows; the count command below uses the same wrapping.
				Yield New Comando(Literals.ShowValuesParenthesesOnlyThousandRows,
					Sub() ValidExecutionOptions.CreateExecutionHandler.ExecuteQuery($"SELECT TOP 1000 * FROM ({vbCrLf}{i.SydadexSql}{vbCrLf}) AS T")) With {
					.Icono = Recursos.BitmapImage("/Resources/img/16x16/view.png")}
				Yield New Comando(Literals.CountValues,
					Sub() ValidExecutionOptions.CreateExecutionHandler.ExecuteQuery($"SELECT count(*) FROM ({vbCrLf}{i.SydadexSql}{vbCrLf}) AS T"))
				Yield New Comando(Literals.ShowStatistics, Sub() DorsaVel.Paneles.PanelDataTableStatistics.ShowDialog(i, ValidExecutionOptions.CreateExecutionHandler.CreateEngineContext())) With {.Icono = Recursos.BitmapImage("/Resources/img/16x16/document_pulse.png")}
			End If
			Yield New Comando(Literals.ShowDiagram, Sub() DorsaVel.Paneles.VentanaBase.MostrarVentana(New PanelDiagram(i, Me.Project)))
		End Function

	End Class
End Namespace
