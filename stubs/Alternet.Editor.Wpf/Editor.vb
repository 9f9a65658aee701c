' Stand-in for Alternet.Editor.Wpf (AlterNET Code Editor for WPF): a text editor on TextBox with the vendor's text source, line/column positions, selection, braces, key mappings and search highlighting kept as data.
Imports System.Windows.Controls.Primitives
Imports Alternet.Common
Imports Alternet.Syntax
Imports DPoint = System.Drawing.Point
Imports DRect = System.Drawing.Rectangle
Imports DColor = System.Drawing.Color

Namespace Alternet.Editor.Wpf

  <Flags>
  Public Enum Keys
    None = 0
    [End] = 35
    Home = 36
    Left = 37
    Up = 38
    Right = 39
    Down = 40
    PageUp = 33
    PageDown = 34
    Shift = &H10000
    Control = &H20000
    Alt = &H40000
  End Enum
  Public Enum SelectionType
    None
    Stream
    Block
  End Enum
  <Flags>
  Public Enum AllowedSelectionMode
    None = 0
    Stream = 1
    Block = 2
  End Enum
  <Flags>
  Public Enum SelectionOptions
    None = 0
    NoFirstSelectionEventForSelectionStart = 1
  End Enum
  <Flags>
  Public Enum BracesOptions
    None = 0
    HighlightBounds = 2
  End Enum

  Public Interface IEdit
    Property Modified As Boolean
  End Interface
  Public Interface IBraceMatching
    Property BracesOptions As BracesOptions
  End Interface

  ''' <summary>The text of one or more editors: lines, caret position, modified flag and highlighted ranges.</summary>
  Public Class TextSource
    Implements IEdit, IBraceMatching
    Private _Lines As New TextLines(Me)
    Private _Modified As Boolean
    Public Event ModifiedChanged As EventHandler
    Public Event TextChanged As EventHandler
    Public Event StateChanged As EventHandler

    Public Property BracesOptions As BracesOptions Implements IBraceMatching.BracesOptions
    Public Property Lexer As ILexer
    ''' <summary>The editor working on this source.</summary>
    Public Property ActiveEdit As TextEditor
    Public Property References As IRangeList
    Public Property SearchResults As IRangeList

    Public ReadOnly Property Lines As TextLines
      Get
        Return _Lines
      End Get
    End Property

    Public Property Text As String
      Get
        Return _Lines.Text
      End Get
      Set(value As String)
        ' Setting the whole text (loading) does not mark the source modified; edits do.
        _Lines.SetText(value)
        OnTextChanged(False)
      End Set
    End Property

    Public Property Modified As Boolean Implements IEdit.Modified
      Get
        Return _Modified
      End Get
      Set(value As Boolean)
        If _Modified <> value Then
          _Modified = value
          RaiseEvent ModifiedChanged(Me, EventArgs.Empty)
        End If
      End Set
    End Property

    ''' <summary>The caret: X column, Y line.</summary>
    Public Property Position As DPoint
      Get
        Return If(ActiveEdit IsNot Nothing, ActiveEdit.Position, _Position)
      End Get
      Set(value As DPoint)
        _Position = value
        If ActiveEdit IsNot Nothing Then ActiveEdit.Position = value
      End Set
    End Property
    Private _Position As DPoint

    Friend Sub OnTextChanged(edited As Boolean)
      If edited Then Modified = True
      RaiseEvent TextChanged(Me, EventArgs.Empty)
      ActiveEdit?.SyncFromSource()
    End Sub
    Friend Sub OnStateChanged()
      RaiseEvent StateChanged(Me, EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' Moves the caret to the start of the line (0-based, kept inside the text; the view follows
    ''' the caret). The vendor's offset, the lines kept in view around it, has no use here.
    ''' </summary>
    Public Sub MoveToLine(line As Integer, offset As Integer)
      Position = New DPoint(0, Math.Max(0, Math.Min(line, Lines.Count - 1)))
    End Sub

    ''' <summary>Inserts text at the caret (selecting it when select is True).</summary>
    Public Sub Insert(text As String, [select] As Boolean)
      If ActiveEdit IsNot Nothing Then
        ActiveEdit.InsertAtCaret(text, [select])
      Else
        Dim idx = Lines.PointToIndex(_Position)
        _Lines.SetText(Me.Text.Insert(idx, text))
        OnTextChanged(True)
      End If
    End Sub

    ''' <summary>
    ''' Inserts the lines at the caret as one block (selecting it when select is True). The
    ''' vendor's last flag has no use here.
    ''' </summary>
    Public Sub InsertBlock(lines As String(), [select] As Boolean, flag As Boolean)
      Insert(String.Join(Environment.NewLine, If(lines, New String() {})), [select])
    End Sub

    Public Overridable Sub TempHighlightSearchResults(searchResults As IRangeList)
      Me.SearchResults = searchResults
      OnStateChanged()
    End Sub
    Public Overridable Sub TempUnhighlightSearchResults()
      SearchResults = Nothing
      OnStateChanged()
    End Sub
    ''' <summary>Highlights the word at the caret in the whole text.</summary>
    Public Overridable Sub TempHighlightReferences()
      Dim ed = ActiveEdit
      If ed Is Nothing Then Return
      Dim word = Lines.GetTextAt(Position)
      If Not String.IsNullOrWhiteSpace(word) Then ed.HighlightAll(word, SearchOptions.WholeWord, Nothing)
    End Sub
  End Class

  ''' <summary>The lines of a text source.</summary>
  Public Class TextLines
    Implements IEnumerable(Of String)
    Private ReadOnly Owner As TextSource
    Private Items As New List(Of String) From {""}
    Friend Sub New(owner As TextSource)
      Me.Owner = owner
    End Sub
    Friend ReadOnly Property Text As String
      Get
        Return String.Join(Environment.NewLine, Items)
      End Get
    End Property
    Friend Sub SetText(value As String)
      Items = If(value, "").Replace(vbCrLf, vbLf).Replace(vbCr, vbLf).Split(ControlChars.Lf).ToList()
    End Sub
    Default Public ReadOnly Property Item(index As Integer) As String
      Get
        Return Items(index)
      End Get
    End Property
    Public ReadOnly Property Count As Integer
      Get
        Return Items.Count
      End Get
    End Property
    ''' <summary>The characters that end a word (white space always does).</summary>
    Public Property DelimiterString As String = ".,;:(){}[]<>+-*/\=!&|^~?%'""@#"

    ''' <summary>The word (characters between delimiters) at a point, or "" outside any word.</summary>
    Public Function GetTextAt(pt As DPoint) As String
      If pt.Y < 0 OrElse pt.Y >= Items.Count Then Return ""
      Dim line = Items(pt.Y)
      If pt.X < 0 OrElse pt.X >= line.Length OrElse Not IsWordChar(line(pt.X)) Then Return ""
      Dim s = pt.X
      While s > 0 AndAlso IsWordChar(line(s - 1))
        s -= 1
      End While
      Dim e = pt.X
      While e < line.Length AndAlso IsWordChar(line(e))
        e += 1
      End While
      Return line.Substring(s, e - s)
    End Function
    Friend Function IsWordChar(c As Char) As Boolean
      Return Not Char.IsWhiteSpace(c) AndAlso DelimiterString.IndexOf(c) < 0
    End Function
    Friend Function PointToIndex(pt As DPoint) As Integer
      Dim nl = Environment.NewLine.Length
      Dim idx = 0
      For i = 0 To Math.Min(pt.Y, Items.Count) - 1
        idx += Items(i).Length + nl
      Next
      If pt.Y < Items.Count Then idx += Math.Min(pt.X, Items(pt.Y).Length)
      Return idx
    End Function
    Friend Function IndexToPoint(index As Integer) As DPoint
      Dim nl = Environment.NewLine.Length
      Dim y = 0
      Dim rest = index
      While y < Items.Count - 1 AndAlso rest > Items(y).Length
        rest -= Items(y).Length + nl
        y += 1
      End While
      Return New DPoint(Math.Max(0, Math.Min(rest, Items(y).Length)), y)
    End Function
    Public Function GetEnumerator() As IEnumerator(Of String) Implements IEnumerable(Of String).GetEnumerator
      Return Items.GetEnumerator()
    End Function
    Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
      Return Items.GetEnumerator()
    End Function
  End Class

  ''' <summary>The selection of an editor.</summary>
  Public Class TextSelection
    Private ReadOnly Editor As TextEditor
    Friend Sub New(editor As TextEditor)
      Me.Editor = editor
    End Sub
    Public Property SelectionType As SelectionType = SelectionType.Stream
    Public ReadOnly Property IsEmpty As Boolean
      Get
        Return Editor.SelectionLength = 0
      End Get
    End Property
    Public ReadOnly Property SelectedText As String
      Get
        Return Editor.SelectedText
      End Get
    End Property
    ''' <summary>Start point and size (Width columns, Height lines) of the selection.</summary>
    Public ReadOnly Property SelectionRect As DRect
      Get
        Dim a = Editor.Source.Lines.IndexToPoint(Editor.SelectionStart)
        Dim b = Editor.Source.Lines.IndexToPoint(Editor.SelectionStart + Editor.SelectionLength)
        Return New DRect(a.X, a.Y, b.X - a.X, b.Y - a.Y)
      End Get
    End Property
    Public Sub SelectLine()
      Dim p = Editor.Position
      SetSelection(SelectionType.Stream, New DPoint(0, p.Y), New DPoint(Editor.Source.Lines(p.Y).Length, p.Y))
    End Sub
    Public Sub SelectAll()
      Editor.SelectAll()
    End Sub
    ''' <summary>Selects from one point to another (a block selection is kept as the stream between its corners).</summary>
    Public Sub SetSelection(type As SelectionType, startPoint As DPoint, endPoint As DPoint)
      SelectionType = type
      Dim a = Editor.Source.Lines.PointToIndex(startPoint)
      Dim b = Editor.Source.Lines.PointToIndex(endPoint)
      Editor.Select(Math.Min(a, b), Math.Abs(b - a))
    End Sub
    Public Sub Clear()
      Editor.Select(Editor.CaretIndex, 0)
    End Sub
  End Class

  ''' <summary>Matching braces ( ) [ ] { } and their highlight colours.</summary>
  Public Class BracesMatching
    Private ReadOnly Editor As TextEditor
    Friend Sub New(editor As TextEditor)
      Me.Editor = editor
    End Sub
    Public Property BackColor As DColor
    Public Property ForeColor As DColor
    Private Shared ReadOnly Opens As String = "([{"
    Private Shared ReadOnly Closes As String = ")]}"
    ''' <summary>Moves pt to the nearest unmatched open brace before it; False when there is none.</summary>
    Public Function FindOpenBrace(ByRef pt As DPoint) As Boolean
      Dim text = Editor.Source.Text
      Dim i = Editor.Source.Lines.PointToIndex(pt) - 1
      Dim depth = 0
      While i >= 0
        Dim c = text(i)
        If Closes.IndexOf(c) >= 0 Then
          depth += 1
        ElseIf Opens.IndexOf(c) >= 0 Then
          If depth = 0 Then
            pt = Editor.Source.Lines.IndexToPoint(i)
            Return True
          End If
          depth -= 1
        End If
        i -= 1
      End While
      Return False
    End Function
    ''' <summary>Moves pt to the closing brace that matches the open brace just before it; False when there is none.</summary>
    Public Function FindClosingBrace(ByRef pt As DPoint) As Boolean
      Dim text = Editor.Source.Text
      Dim i = Editor.Source.Lines.PointToIndex(pt)
      Dim depth = 0
      While i < text.Length
        Dim c = text(i)
        If Opens.IndexOf(c) >= 0 Then
          depth += 1
        ElseIf Closes.IndexOf(c) >= 0 Then
          If depth = 0 Then
            pt = Editor.Source.Lines.IndexToPoint(i)
            Return True
          End If
          depth -= 1
        End If
        i += 1
      End While
      Return False
    End Function
  End Class

  Public Delegate Sub KeyEvent()

  ''' <summary>The editor's built-in key actions.</summary>
  Public Class EventHandlers
    Private ReadOnly Editor As TextEditor
    Friend Sub New(editor As TextEditor)
      Me.Editor = editor
      SelectLineUpEvent = Sub() Editor.ExtendSelection(0, -1)
      SelectLineDownEvent = Sub() Editor.ExtendSelection(0, 1)
      SelectCharLeftEvent = Sub() Editor.ExtendSelection(-1, 0)
      SelectCharRightEvent = Sub() Editor.ExtendSelection(1, 0)
      SelectPageUpEvent = Sub() Editor.ExtendSelection(0, -Editor.LinesPerPage)
      SelectPageDownEvent = Sub() Editor.ExtendSelection(0, Editor.LinesPerPage)
      SelectLineBeginEvent = Sub() Editor.ExtendSelection(-Editor.Position.X, 0)
      SelectLineEndEvent = Sub() Editor.ExtendSelection(Editor.Source.Lines(Editor.Position.Y).Length - Editor.Position.X, 0)
    End Sub
    Public ReadOnly Property SelectLineUpEvent As KeyEvent
    Public ReadOnly Property SelectLineDownEvent As KeyEvent
    Public ReadOnly Property SelectCharLeftEvent As KeyEvent
    Public ReadOnly Property SelectCharRightEvent As KeyEvent
    Public ReadOnly Property SelectPageUpEvent As KeyEvent
    Public ReadOnly Property SelectPageDownEvent As KeyEvent
    Public ReadOnly Property SelectLineBeginEvent As KeyEvent
    Public ReadOnly Property SelectLineEndEvent As KeyEvent
  End Class

  ''' <summary>Key combinations mapped to actions (with the selection type they make).</summary>
  Public Class KeyList
    Private ReadOnly Map As New Dictionary(Of Keys, (Action As KeyEvent, Type As SelectionType))
    Friend Sub New(handlers As EventHandlers)
      Me.Handlers = handlers
    End Sub
    Public ReadOnly Property Handlers As Object
    Public Sub Add(keys As Keys, action As KeyEvent, Optional selectionType As SelectionType = SelectionType.Stream)
      Map(keys) = (action, selectionType)
    End Sub
    Public Sub Remove(keys As Keys)
      Map.Remove(keys)
    End Sub
    Friend Function TryExecute(keys As Keys, selection As TextSelection) As Boolean
      Dim entry As (Action As KeyEvent, Type As SelectionType) = Nothing
      If Not Map.TryGetValue(keys, entry) Then Return False
      selection.SelectionType = entry.Type
      entry.Action()
      Return True
    End Function
  End Class

  ''' <summary>The code editor: a TextBox over a TextSource, with line/column positions.</summary>
  Public Class TextEditor
    Inherits TextBox
    Private _Source As TextSource
    Private Syncing As Boolean
    Public Event ModifiedChanged As EventHandler
    Public Event SourceStateChanged As EventHandler

    Public Sub New()
      AcceptsReturn = True
      AcceptsTab = True
      Selection = New TextSelection(Me)
      Braces = New BracesMatching(Me)
      KeyList = New KeyList(New EventHandlers(Me))
      Source = New TextSource()
    End Sub

    Public ReadOnly Property Selection As TextSelection
    Public ReadOnly Property Braces As BracesMatching
    Public ReadOnly Property KeyList As KeyList
    Public Property SelectionForeColor As Object
    Public Property HighlightReferences As Boolean
    Public Property SelectionOptions As SelectionOptions
    Public Property AllowedSelectionMode As AllowedSelectionMode = AllowedSelectionMode.Stream
    Public Property LinesPerPage As Integer = 25
    Public Property [ReadOnly] As Boolean
      Get
        Return IsReadOnly
      End Get
      Set(value As Boolean)
        IsReadOnly = value
      End Set
    End Property

    Public Property Lexer As ILexer
      Get
        Return Source.Lexer
      End Get
      Set(value As ILexer)
        Source.Lexer = value
      End Set
    End Property

    ''' <summary>The text source; assigning one shows its text here.</summary>
    Public Property Source As TextSource
      Get
        Return _Source
      End Get
      Set(value As TextSource)
        If _Source IsNot Nothing Then
          RemoveHandler _Source.ModifiedChanged, AddressOf OnSourceModifiedChanged
          RemoveHandler _Source.StateChanged, AddressOf OnSourceStateChanged
          If _Source.ActiveEdit Is Me Then _Source.ActiveEdit = Nothing
        End If
        Dim oldText = If(_Source?.Text, Text)
        _Source = If(value, New TextSource())
        _Source.ActiveEdit = Me
        AddHandler _Source.ModifiedChanged, AddressOf OnSourceModifiedChanged
        AddHandler _Source.StateChanged, AddressOf OnSourceStateChanged
        If value IsNot Nothing AndAlso String.IsNullOrEmpty(_Source.Text) AndAlso Not String.IsNullOrEmpty(oldText) Then
          _Source.Lines.SetText(oldText)
        End If
        SyncFromSource()
      End Set
    End Property

    Public ReadOnly Property Lines As TextLines
      Get
        Return Source.Lines
      End Get
    End Property

    Private Sub OnSourceModifiedChanged(sender As Object, e As EventArgs)
      RaiseEvent ModifiedChanged(Me, e)
    End Sub
    Private Sub OnSourceStateChanged(sender As Object, e As EventArgs)
      RaiseEvent SourceStateChanged(Me, e)
    End Sub

    Friend Sub SyncFromSource()
      If Syncing Then Return
      Syncing = True
      Dim t = _Source.Text
      If Text <> t Then Text = t
      Syncing = False
    End Sub

    Protected Overrides Sub OnTextChanged(e As TextChangedEventArgs)
      If Not Syncing AndAlso _Source IsNot Nothing Then
        Syncing = True
        _Source.Lines.SetText(Text)
        Syncing = False
        _Source.OnTextChanged(True)
      End If
      MyBase.OnTextChanged(e)
    End Sub

    Protected Overrides Sub OnSelectionChanged(e As RoutedEventArgs)
      MyBase.OnSelectionChanged(e)
      _Source?.OnStateChanged()
      If HighlightReferences AndAlso _Source IsNot Nothing Then _Source.TempHighlightReferences()
    End Sub

    ''' <summary>The caret as X column and Y line.</summary>
    Public Property Position As DPoint
      Get
        Return Source.Lines.IndexToPoint(CaretIndex)
      End Get
      Set(value As DPoint)
        CaretIndex = Source.Lines.PointToIndex(value)
      End Set
    End Property

    ''' <summary>Moves the caret to a line (keeping the column where the line allows) and scrolls to it.</summary>
    Public Sub MoveToLine(line As Integer, Optional linesAbove As Integer = 0)
      Dim y = Math.Max(0, Math.Min(line, Source.Lines.Count - 1))
      Position = New DPoint(Math.Min(Position.X, Source.Lines(y).Length), y)
      ScrollToLine(Math.Max(0, y - linesAbove))
    End Sub

    ''' <summary>The text position (X column, Y line) under a point of this control.</summary>
    Public Function ScreenToText(pt As Point) As DPoint
      Dim idx = GetCharacterIndexFromPoint(pt, True)
      If idx < 0 Then Return Position
      Return Source.Lines.IndexToPoint(idx)
    End Function

    Friend Sub InsertAtCaret(value As String, [select] As Boolean)
      Dim start = SelectionStart
      SelectedText = value
      If [select] Then
        Me.Select(start, value.Length)
      Else
        CaretIndex = start + value.Length
      End If
    End Sub

    Friend Sub ExtendSelection(dx As Integer, dy As Integer)
      Dim anchor = If(SelectionLength = 0, CaretIndex, SelectionStart)
      Dim p = Position
      Dim y = Math.Max(0, Math.Min(Source.Lines.Count - 1, p.Y + dy))
      Dim x = Math.Max(0, Math.Min(Source.Lines(y).Length, p.X + dx))
      Dim target = Source.Lines.PointToIndex(New DPoint(x, y))
      Me.Select(Math.Min(anchor, target), Math.Abs(target - anchor))
    End Sub

    ''' <summary>Finds every occurrence of a text and gives the ranges to the source's search highlighting.</summary>
    Public Function HighlightAll(text As String, options As SearchOptions, expression As Object) As Integer
      Dim ranges As New RangeList
      If String.IsNullOrEmpty(text) Then Return 0
      ' The expression argument and the RegularExpressions flag are ignored in this stub, so the
      ' text is always matched literally and only within single lines; the AlterNET editor matches
      ' with the given regular expression when that option is set.
      Dim cmp = If(options.HasFlag(SearchOptions.CaseSensitive), StringComparison.Ordinal, StringComparison.OrdinalIgnoreCase)
      For y = 0 To Source.Lines.Count - 1
        Dim line = Source.Lines(y)
        Dim i = line.IndexOf(text, cmp)
        While i >= 0
          Dim whole = Not options.HasFlag(SearchOptions.WholeWord) OrElse
                      ((i = 0 OrElse Not Source.Lines.IsWordChar(line(i - 1))) AndAlso (i + text.Length >= line.Length OrElse Not Source.Lines.IsWordChar(line(i + text.Length))))
          If whole Then ranges.Add(New Range(New DPoint(i, y), New DPoint(i + text.Length, y)))
          i = line.IndexOf(text, i + text.Length, cmp)
        End While
      Next
      Source.TempHighlightSearchResults(ranges)
      Return ranges.Count
    End Function

    ''' <summary>Runs the mapped key action of a key combination, if any.</summary>
    Protected Overrides Sub OnPreviewKeyDown(e As KeyEventArgs)
      Dim k = ToKeys(If(e.Key = Key.System, e.SystemKey, e.Key))
      If k <> Keys.None Then
        If Keyboard.Modifiers.HasFlag(ModifierKeys.Alt) Then k = k Or Keys.Alt
        If Keyboard.Modifiers.HasFlag(ModifierKeys.Control) Then k = k Or Keys.Control
        If Keyboard.Modifiers.HasFlag(ModifierKeys.Shift) Then k = k Or Keys.Shift
        If KeyList.TryExecute(k, Selection) Then
          e.Handled = True
          Return
        End If
      End If
      MyBase.OnPreviewKeyDown(e)
    End Sub
    ''' <summary>
    ''' This stub translates only these eight navigation keys, so a KeyList entry for any other key,
    ''' such as a letter or Delete with Control, is stored but never run; the AlterNET editor's key
    ''' list dispatches any key combination.
    ''' </summary>
    Private Shared Function ToKeys(k As Key) As Keys
      Select Case k
        Case Key.Up : Return Keys.Up
        Case Key.Down : Return Keys.Down
        Case Key.Left : Return Keys.Left
        Case Key.Right : Return Keys.Right
        Case Key.PageUp : Return Keys.PageUp
        Case Key.PageDown : Return Keys.PageDown
        Case Key.Home : Return Keys.Home
        Case Key.End : Return Keys.End
        Case Else : Return Keys.None
      End Select
    End Function
  End Class

End Namespace
