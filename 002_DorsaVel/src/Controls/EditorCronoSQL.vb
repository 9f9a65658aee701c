' Provides a SQL text editor with a lexer scheme loaded from a resource, brace and reference
' highlighting, and a BindableText property kept in step with the text in both directions. It adds
' Ctrl+Alt block-selection keys, a help context menu built on each right-click from the identifier
' under the pointer, and a Ctrl+8 command that selects a bracketed span or the whole text.
' CustomTextSource routes the editor's find-all highlighting into References while it highlights
' the word at the caret. EditorPopupMenuInfo carries the menu, word and text position to
' OnPreparePopupMenu, which derived classes can override.
Imports System.Drawing
Imports System.Windows
Imports System.Windows.Input
Imports Alternet.Editor.Wpf
Imports Alternet.Syntax
Imports ValmeZo
Imports ValmeZo.Language
Imports Crono.Sql
Imports Crono.Sql.Language
Imports DevExpress.Xpf.Bars
Imports Point = System.Drawing.Point

Namespace Controls
  Public Class EditorCronoSQL
    Inherits TextEditor

    ''' <summary>
    ''' One menu instance is reused: it is cleared and refilled on each right-click.
    ''' </summary>
    Private ReadOnly EditorContextMenu As New PopupMenu

    Public Shared ReadOnly BindableTextProperty As DependencyProperty = DependencyProperty.Register("BindableText", GetType(String), GetType(EditorCronoSQL), New FrameworkPropertyMetadata(New PropertyChangedCallback(AddressOf BindableTextProperty_Changed)))

    Public Property BindableText As String
      Get
        Return GetValue(BindableTextProperty)
      End Get
      Set(value As String)
        SetValue(BindableTextProperty, value)
      End Set
    End Property

    ''' <summary>
    ''' Writes the bound value into the editor only when it differs from the current text. The echo
    ''' from UpdateBindableText therefore stops here instead of looping.
    ''' </summary>
    Private Shared Sub BindableTextProperty_Changed(obj As DependencyObject, e As DependencyPropertyChangedEventArgs)
      Dim ed As EditorCronoSQL = obj
      If ed.Text <> ed.BindableText Then
        ed.Source.Text = ed.BindableText
      End If
    End Sub

    ''' <summary>
    ''' Shared flag so that FontFamily ownership is registered only once for the type, whichever
    ''' instance is created first.
    ''' </summary>
    Private Shared _WorkaroundFontFamilyBug As Boolean = True

    Public Sub WorkaroundFontFamilyBug()
      If _WorkaroundFontFamilyBug Then
        ' With Inherits False, the editor's font family does not come from its ancestors in the
        ' element tree.
        System.Windows.Controls.Control.FontFamilyProperty.AddOwner(GetType(EditorCronoSQL), New FrameworkPropertyMetadata With {
         .Inherits = False
         })
        _WorkaroundFontFamilyBug = False
      End If
    End Sub

    Public Sub New()
      WorkaroundFontFamilyBug()
      ' The custom source must be set before the next line, which casts Source to IBraceMatching.
      Source = New CustomTextSource
      CType(Source, IBraceMatching).BracesOptions = BracesOptions.HighlightBounds
      Braces.BackColor = Color.LightGray
      Braces.ForeColor = Color.Red
      Me.SelectionForeColor = Nothing
      ' The word at the caret is highlighted through CustomTextSource.TempHighlightReferences.
      HighlightReferences = True
      Dim sqlParser As New Parser

      ' The lexer scheme is read from an XML string resource.
      sqlParser.Scheme.LoadStream(New IO.StringReader(CommonResources.MsSqlXml))
      Lexer = sqlParser
      'Modificar las opciones de selección de la clase TextEditor
      Me.SelectionOptions = SelectionOptions.NoFirstSelectionEventForSelectionStart + Me.SelectionOptions
      ' Block mode must be allowed for the Ctrl+Alt mappings added below.
      Me.AllowedSelectionMode = AllowedSelectionMode.Stream Or AllowedSelectionMode.Block
      Me.Resources.MergedDictionaries.Add(New ResourceDictionary With {.Source = New Uri("pack://application:,,,/DorsaVel;component/Themes/AlternetEditorStyles.xaml", UriKind.Absolute)})
      AddKeyMappingsForMulticursorOnControlAlt()
      AplicarFixBarItems(Me.EditorContextMenu)
      BarManager.SetDXContextMenu(Me, Me.EditorContextMenu)
    End Sub

    ''' <summary>
    ''' Ctrl+Alt with an arrow, Page Up/Down, Home or End extends a block (column) selection. For
    ''' example, Ctrl+Alt+Down grows the block by one line.
    ''' </summary>
    Private Sub AddKeyMappingsForMulticursorOnControlAlt()
      Dim e = TryCast(KeyList.Handlers, EventHandlers)
      KeyList.Add(Keys.Alt Or Keys.Control Or Keys.Up, e.SelectLineUpEvent, SelectionType.Block)
      KeyList.Add(Keys.Alt Or Keys.Control Or Keys.Down, e.SelectLineDownEvent, SelectionType.Block)
      KeyList.Add(Keys.Alt Or Keys.Control Or Keys.Left, e.SelectCharLeftEvent, SelectionType.Block)
      KeyList.Add(Keys.Alt Or Keys.Control Or Keys.Right, e.SelectCharRightEvent, SelectionType.Block)
      KeyList.Add(Keys.Alt Or Keys.Control Or Keys.PageUp, e.SelectPageUpEvent, SelectionType.Block)
      KeyList.Add(Keys.Alt Or Keys.Control Or Keys.PageDown, e.SelectPageDownEvent, SelectionType.Block)
      KeyList.Add(Keys.Alt Or Keys.Control Or Keys.Home, e.SelectLineBeginEvent, SelectionType.Block)
      KeyList.Add(Keys.Alt Or Keys.Control Or Keys.End, e.SelectLineEndEvent, SelectionType.Block)
    End Sub


    ''' <summary>
    ''' SetCurrentValue updates the value while leaving any binding on BindableText in place.
    ''' </summary>
    Private Sub UpdateBindableText() Handles Me.TextChanged
      SetCurrentValue(BindableTextProperty, Text)
    End Sub

    Protected Overrides Sub OnMouseRightButtonUp(e As MouseButtonEventArgs)
      MyBase.OnMouseRightButtonUp(e)
      EditorContextMenu.Items.Clear()
      ' Converts the mouse position to a column and line, then passes the identifier found there.
      Dim pt = ScreenToText(e.GetPosition(Me))
      OnPreparePopupMenu(New EditorPopupMenuInfo(EditorContextMenu, GetTextAt(pt), pt))
    End Sub

    ''' <summary>
    ''' Names of the functions the help describes: its pages in the functions directory.
    ''' </summary>
    Private Shared ReadOnly Property KnownFunctions As HashSet(Of String)
      Get
        ' Recomputed on every access by scanning all help URIs; matching ignores case, and the set
        ' is empty when there is no functions URI.
        Dim functionsUri = Help.CronoSqlFunctionsUri()
        Dim names As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        If functionsUri Is Nothing Then Return names
        For Each u In Help.HelpUris
          ' Only files directly or indirectly under the functions URI count, and each is named by
          ' its file name without extension.
          If Not u.IsDirectoryUri AndAlso u.AbsoluteUri.StartsWith(functionsUri.AbsoluteUri, StringComparison.OrdinalIgnoreCase) Then names.Add(u.GetFileNameWithoutExtension)
        Next
        Return names
      End Get
    End Property

    ''' <summary>
    ''' A known view or function under the pointer gets one help item, a function name being shown
    ''' in upper case. Any other word with a help page gets no item, and an empty word gives a
    ''' general functions help item.
    ''' </summary>
    Protected Overridable Sub OnPreparePopupMenu(menuInfo As EditorPopupMenuInfo)
      If menuInfo.Text.IsNotNullOrEmpty Then
        ' The lookup uses the result of Desencorcheta, not the raw text.
        Dim identifier = menuInfo.Text.Desencorcheta
        Dim helpUri = Help.GetHelpUri(identifier)
        If helpUri IsNot Nothing Then
          Dim cmd As Comando = Nothing
          If CronoViews.Contains(identifier) Then
            cmd = New Comando(String.Format(Literals.HelpViewParameter, identifier), Sub() helpUri.Start(), Nothing)
          ElseIf KnownFunctions.Contains(identifier) Then
            cmd = New Comando(String.Format(Literals.HelpFunctionParameter, identifier.ToUpper), Sub() helpUri.Start(), Nothing)
          End If
          If cmd IsNot Nothing Then
            cmd.Icono = Recursos.BitmapImage("/Resources/img/16x16/lifebelt.png")
            menuInfo.Menu.Items.Add(CrearBarItem(cmd))
          End If
        End If
      Else
        Dim helpUri = Help.CronoSqlFunctionsUri()
        Dim cmd = New Comando(Literals.HelpAboutCronoFunctions, Sub() helpUri.Start(), Nothing) With {.Icono = Recursos.BitmapImage("/Resources/img/16x16/lifebelt.png")}
        menuInfo.Menu.Items.Add(CrearBarItem(cmd))
      End If
    End Sub

    Public Function GetTextAt(point As Point) As String
      ' Y selects the line and X the column; the identifier at that column is returned as its full
      ' name.
      Return Lines(point.Y).IdentificadorEnLaPosicion(point.X).ToIdentifier.FullName
    End Function

    ''' <summary>
    ''' Ctrl+8 selects the span from an enclosing open brace through its closing brace, or the whole
    ''' text if no open brace is found.
    ''' </summary>
    Private Sub CustomOnKeyUp(sender As Object, e As System.Windows.Input.KeyEventArgs) Handles Me.KeyUp
      If Device.IsControlKeyDown AndAlso e.Key = System.Windows.Input.Key.D8 Then
        Dim pt As Point
        If Selection.IsEmpty Then
          pt = Position
        Else
          ' With a selection, the search starts at the rectangle's far corner, its location plus
          ' its width and height.
          Dim rec = Selection.SelectionRect
          pt = rec.Location
          pt.X += rec.Width
          pt.Y += rec.Height
        End If
        If Braces.FindOpenBrace(pt) Then
          Dim pt2 As New Point(pt.X + 1, pt.Y)
          If Braces.FindClosingBrace(pt2) Then
            ' Moving one column past the closing brace puts the brace itself inside the selection.
            pt2.X += 1
            Selection.SetSelection(SelectionType.Stream, pt, pt2)
          End If
        Else
          Selection.SelectAll()
        End If
        e.Handled = True
      End If
    End Sub

    ''' <summary>
    ''' Does not call the base handler, so the TextEditor's own mouse-move handling never runs.
    ''' </summary>
    Protected Overrides Sub OnMouseMove(e As System.Windows.Input.MouseEventArgs)
    End Sub

  End Class

  ''' <summary>
  ''' Reuses the search-highlight path for reference highlighting: while inReferences is set,
  ''' results go to References and the temporary unhighlight is skipped.
  ''' </summary>
  Public Class CustomTextSource
    Inherits TextSource

    Public Overrides Sub TempUnhighlightSearchResults()
      If Not inReferences Then MyBase.TempUnhighlightSearchResults()
    End Sub
    ''' <summary>
    ''' True only during the HighlightAll call in TempHighlightReferences; the Finally block clears
    ''' it even if that call throws.
    ''' </summary>
    Private inReferences As Boolean
    Public Overrides Sub TempHighlightSearchResults(searchResults As Alternet.Common.IRangeList)
      If inReferences Then
        References = searchResults
      Else
        MyBase.TempHighlightSearchResults(searchResults)
      End If
    End Sub

    Private Function IsHighlightable(word As String) As Boolean
      ' Rejects blank text and any substring of the bracket string, so "(" and "[]" are skipped
      ' while "id" passes.
      Return Not word.IsNullOrEmptyOrSpaces AndAlso Not ".()[]{}".Contains(word)
    End Function

    Public Overrides Sub TempHighlightReferences()
      Dim ed = ActiveEdit
      If ed IsNot Nothing Then
        Dim word = Lines.GetTextAt(Position)
        If Not IsHighlightable(word) Then
          ' When the caret sits just after a word, as in "id|)", the text at the caret is ")", so
          ' the column to the left is tried and yields "id".
          If Position.X > 0 Then
            word = Lines.GetTextAt(New Point(Position.X - 1, Position.Y))
          End If
        End If
        If IsHighlightable(word) Then
          inReferences = True
          Try
            ' Matches whole words only.
            ed.HighlightAll(word, SearchOptions.WholeWord, Nothing)
          Finally
            inReferences = False
          End Try
        End If
      End If
    End Sub

  End Class

  ''' <summary>
  ''' Immutable bundle of the menu to fill, the identifier under the pointer and its text position.
  ''' </summary>
  Public Class EditorPopupMenuInfo
    Public ReadOnly Property Menu As PopupMenu
    Public ReadOnly Property Text As String
    Public ReadOnly Property Position As Point

    Public Sub New(ByVal menu As PopupMenu, ByVal text As String, ByVal position As Point)
      Me.Menu = menu
      Me.Text = text
      Me.Position = position
    End Sub
  End Class
End Namespace
