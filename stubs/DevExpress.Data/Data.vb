' Stand-in for DevExpress.Data and DevExpress.Data.Filtering (DevExpress Data): summary and sort enums, grid events, and the criteria language (parse, print, visit).
Imports System.Text

Namespace DevExpress.Data
  Public Enum ColumnSortOrder
    None
    Ascending
    Descending
  End Enum
  Public Enum SummaryItemType
    Sum
    Min
    Max
    Count
    Average
    Custom
    None
  End Enum
  Public Enum CustomSummaryProcess
    Start
    Calculate
    Finalize
  End Enum

  ''' <summary>One step of a custom summary: Start, Calculate per row, Finalize; TotalValue carries the result.</summary>
  Public Class CustomSummaryEventArgs
    Inherits EventArgs
    Public Sub New(item As Object, process As CustomSummaryProcess, fieldValue As Object, rowHandle As Integer, Optional row As Object = Nothing, Optional isGroupSummary As Boolean = False)
      Me.Row = row
      Me.IsGroupSummary = isGroupSummary
      Me.Item = item
      Me.SummaryProcess = process
      Me.FieldValue = fieldValue
      Me.RowHandle = rowHandle
    End Sub
    Public ReadOnly Property Item As Object
    Public ReadOnly Property SummaryProcess As CustomSummaryProcess
    Public ReadOnly Property FieldValue As Object
    Public ReadOnly Property RowHandle As Integer
    Public Property TotalValue As Object
    Public Property TotalValueReady As Boolean
    Public ReadOnly Property Row As Object
    Public ReadOnly Property IsGroupSummary As Boolean
    Public ReadOnly Property IsTotalSummary As Boolean
      Get
        Return Not IsGroupSummary
      End Get
    End Property
  End Class
  Public Delegate Sub CustomSummaryEventHandler(sender As Object, e As CustomSummaryEventArgs)

  ''' <summary>A filter about to be applied; handlers may replace Filter.</summary>
  Public Class SubstituteFilterEventArgs
    Inherits EventArgs
    Public Sub New(filter As Filtering.CriteriaOperator)
      Me.Filter = filter
    End Sub
    Public Property Filter As Filtering.CriteriaOperator
  End Class

  ''' <summary>The rows of a grid after filter and sort.</summary>
  Public Class BaseGridController
    Private ReadOnly Source As Func(Of IList)
    Public Sub New(source As Func(Of IList))
      Me.Source = source
    End Sub
    ''' <summary>
    ''' This stub neither filters nor sorts: it returns the list from the constructor's function
    ''' unchanged, while DevExpress returns the controller's rows after its active filter and
    ''' sorting are applied.
    ''' </summary>
    Public Function GetAllFilteredAndSortedRows() As IList
      Return Source()
    End Function
  End Class
End Namespace

Namespace DevExpress.Data.Filtering

  Public Enum FunctionOperatorType
    None
    Custom
    IsNull
    IsNullOrEmpty
    Trim
    Len
    Substring
    Upper
    Lower
    Concat
    Iif
    Contains
    StartsWith
    EndsWith
    ToStr
  End Enum
  Public Enum GroupOperatorType
    [And]
    [Or]
  End Enum
  Public Enum BinaryOperatorType
    Equal
    NotEqual
    Greater
    Less
    LessOrEqual
    GreaterOrEqual
    [Like]
    Plus
    Minus
    Multiply
    Divide
  End Enum
  Public Enum UnaryOperatorType
    [Not]
    IsNull
    Minus
  End Enum

  ''' <summary>A node of a criteria expression.</summary>
  Public MustInherit Class CriteriaOperator
    Public MustOverride Function Accept(visitor As ICriteriaVisitor) As CriteriaOperator

    Public Shared Function Parse(text As String, ParamArray parameters As Object()) As CriteriaOperator
      If String.IsNullOrWhiteSpace(text) Then Return Nothing
      Return New CriteriaParser(text, parameters).ParseAll()
    End Function
    Public Shared Function TryParse(text As String, ParamArray parameters As Object()) As CriteriaOperator
      Try
        Return Parse(text, parameters)
      Catch ex As FormatException
        Return Nothing
      End Try
    End Function
    Public MustOverride Overrides Function ToString() As String
    Public Overloads Shared Function ToString(op As CriteriaOperator) As String
      Return If(op Is Nothing, String.Empty, op.ToString())
    End Function
    Public Shared Function [And](left As CriteriaOperator, right As CriteriaOperator) As CriteriaOperator
      If left Is Nothing Then Return right
      If right Is Nothing Then Return left
      Return New GroupOperator(GroupOperatorType.And, left, right)
    End Function
    Public Shared Function [Or](left As CriteriaOperator, right As CriteriaOperator) As CriteriaOperator
      If left Is Nothing Then Return right
      If right Is Nothing Then Return left
      Return New GroupOperator(GroupOperatorType.Or, left, right)
    End Function
  End Class

  Public Interface ICriteriaVisitor
    Function VisitOperand(op As OperandProperty) As CriteriaOperator
    Function VisitValue(op As OperandValue) As CriteriaOperator
    Function VisitFunction(op As FunctionOperator) As CriteriaOperator
    Function VisitGroup(op As GroupOperator) As CriteriaOperator
    Function VisitBinary(op As BinaryOperator) As CriteriaOperator
    Function VisitUnary(op As UnaryOperator) As CriteriaOperator
    Function VisitIn(op As InOperator) As CriteriaOperator
    Function VisitBetween(op As BetweenOperator) As CriteriaOperator
  End Interface

  ''' <summary>LeftOperand In (Operands).</summary>
  Public Class InOperator
    Inherits CriteriaOperator
    Public Sub New(leftOperand As CriteriaOperator, operands As IEnumerable(Of CriteriaOperator))
      Me.LeftOperand = leftOperand
      Me.Operands = New List(Of CriteriaOperator)(operands)
    End Sub
    Public Property LeftOperand As CriteriaOperator
    Public ReadOnly Property Operands As List(Of CriteriaOperator)
    Public Overrides Function Accept(visitor As ICriteriaVisitor) As CriteriaOperator
      Return visitor.VisitIn(Me)
    End Function
    Public Overrides Function ToString() As String
      Return CriteriaOperator.ToString(LeftOperand) & " In (" & String.Join(", ", Operands.Select(Function(o) CriteriaOperator.ToString(o))) & ")"
    End Function
  End Class

  ''' <summary>TestExpression Between (BeginExpression, EndExpression), both ends included.</summary>
  Public Class BetweenOperator
    Inherits CriteriaOperator
    Public Sub New(testExpression As CriteriaOperator, beginExpression As CriteriaOperator, endExpression As CriteriaOperator)
      Me.TestExpression = testExpression
      Me.BeginExpression = beginExpression
      Me.EndExpression = endExpression
    End Sub
    Public Property TestExpression As CriteriaOperator
    Public Property BeginExpression As CriteriaOperator
    Public Property EndExpression As CriteriaOperator
    Public Overrides Function Accept(visitor As ICriteriaVisitor) As CriteriaOperator
      Return visitor.VisitBetween(Me)
    End Function
    Public Overrides Function ToString() As String
      Return CriteriaOperator.ToString(TestExpression) & " Between (" & CriteriaOperator.ToString(BeginExpression) & ", " & CriteriaOperator.ToString(EndExpression) & ")"
    End Function
  End Class

  Public Class OperandProperty
    Inherits CriteriaOperator
    Public Sub New(propertyName As String)
      Me.PropertyName = propertyName
    End Sub
    Public Property PropertyName As String
    Public Overrides Function Accept(visitor As ICriteriaVisitor) As CriteriaOperator
      Return visitor.VisitOperand(Me)
    End Function
    Public Overrides Function ToString() As String
      Return "[" & PropertyName & "]"
    End Function
  End Class

  Public Class OperandValue
    Inherits CriteriaOperator
    Public Sub New(value As Object)
      Me.Value = value
    End Sub
    Public Property Value As Object
    Public Overrides Function Accept(visitor As ICriteriaVisitor) As CriteriaOperator
      Return visitor.VisitValue(Me)
    End Function
    Public Overrides Function ToString() As String
      Dim v = Value
      If v Is Nothing OrElse TypeOf v Is DBNull Then Return "?"
      If TypeOf v Is String Then Return "'" & CStr(v).Replace("'", "''") & "'"
      If TypeOf v Is Boolean Then Return If(CBool(v), "True", "False")
      If TypeOf v Is Date Then Return "#" & CDate(v).ToString("yyyy-MM-dd HH:mm:ss", Globalization.CultureInfo.InvariantCulture) & "#"
      Return Convert.ToString(v, Globalization.CultureInfo.InvariantCulture)
    End Function
  End Class

  Public Class ConstantValue
    Inherits OperandValue
    Public Sub New(value As Object)
      MyBase.New(value)
    End Sub
  End Class

  Public Class FunctionOperator
    Inherits CriteriaOperator
    Public Sub New(operatorType As FunctionOperatorType, ParamArray operands As CriteriaOperator())
      Me.OperatorType = operatorType
      Me.Operands = New List(Of CriteriaOperator)(operands)
    End Sub
    Public Sub New(operatorType As FunctionOperatorType, operands As IEnumerable(Of CriteriaOperator))
      Me.OperatorType = operatorType
      Me.Operands = New List(Of CriteriaOperator)(operands)
    End Sub
    Public Property OperatorType As FunctionOperatorType
    Public ReadOnly Property Operands As List(Of CriteriaOperator)
    Public Overrides Function Accept(visitor As ICriteriaVisitor) As CriteriaOperator
      Return visitor.VisitFunction(Me)
    End Function
    Public Overrides Function ToString() As String
      ' A custom function prints here as Custom('Name', args), because the parser puts its name in
      ' as the first operand; DevExpress prints the same node as Name(args).
      Return OperatorType.ToString() & "(" & String.Join(", ", Operands.Select(Function(o) CriteriaOperator.ToString(o))) & ")"
    End Function
  End Class

  Public Class GroupOperator
    Inherits CriteriaOperator
    Public Sub New(operatorType As GroupOperatorType, ParamArray operands As CriteriaOperator())
      Me.OperatorType = operatorType
      Me.Operands = New List(Of CriteriaOperator)(operands.Where(Function(o) o IsNot Nothing))
    End Sub
    Public Property OperatorType As GroupOperatorType
    Public ReadOnly Property Operands As List(Of CriteriaOperator)
    Public Overrides Function Accept(visitor As ICriteriaVisitor) As CriteriaOperator
      Return visitor.VisitGroup(Me)
    End Function
    Public Overrides Function ToString() As String
      Return "(" & String.Join(If(OperatorType = GroupOperatorType.And, " And ", " Or "), Operands.Select(Function(o) o.ToString())) & ")"
    End Function
  End Class

  Public Class BinaryOperator
    Inherits CriteriaOperator
    Public Sub New(left As CriteriaOperator, right As CriteriaOperator, operatorType As BinaryOperatorType)
      Me.LeftOperand = left
      Me.RightOperand = right
      Me.OperatorType = operatorType
    End Sub
    Public Property LeftOperand As CriteriaOperator
    Public Property RightOperand As CriteriaOperator
    Public Property OperatorType As BinaryOperatorType
    Friend Shared ReadOnly Symbols As New Dictionary(Of BinaryOperatorType, String) From {
      {BinaryOperatorType.Equal, "="}, {BinaryOperatorType.NotEqual, "<>"}, {BinaryOperatorType.Greater, ">"}, {BinaryOperatorType.Less, "<"},
      {BinaryOperatorType.LessOrEqual, "<="}, {BinaryOperatorType.GreaterOrEqual, ">="}, {BinaryOperatorType.Like, "Like"},
      {BinaryOperatorType.Plus, "+"}, {BinaryOperatorType.Minus, "-"}, {BinaryOperatorType.Multiply, "*"}, {BinaryOperatorType.Divide, "/"}}
    Public Overrides Function Accept(visitor As ICriteriaVisitor) As CriteriaOperator
      Return visitor.VisitBinary(Me)
    End Function
    Public Overrides Function ToString() As String
      Dim side = Function(o As CriteriaOperator) If(TypeOf o Is BinaryOperator, "(" & o.ToString() & ")", CriteriaOperator.ToString(o))
      Return side(LeftOperand) & " " & Symbols(OperatorType) & " " & side(RightOperand)
    End Function
  End Class

  Public Class UnaryOperator
    Inherits CriteriaOperator
    Public Sub New(operatorType As UnaryOperatorType, operand As CriteriaOperator)
      Me.OperatorType = operatorType
      Me.Operand = operand
    End Sub
    Public Property OperatorType As UnaryOperatorType
    Public Property Operand As CriteriaOperator
    Public Overrides Function Accept(visitor As ICriteriaVisitor) As CriteriaOperator
      Return visitor.VisitUnary(Me)
    End Function
    Public Overrides Function ToString() As String
      Select Case OperatorType
        Case UnaryOperatorType.Not
          Return "Not " & CriteriaOperator.ToString(Operand)
        Case UnaryOperatorType.IsNull
          Return CriteriaOperator.ToString(Operand) & " Is Null"
        Case Else
          Return "-" & CriteriaOperator.ToString(Operand)
      End Select
    End Function
  End Class

  ''' <summary>Visits a criteria tree and rebuilds it; overrides replace nodes.</summary>
  Public MustInherit Class CriteriaPatcherBase
    Implements ICriteriaVisitor
    Public Function AcceptOperator(op As CriteriaOperator) As CriteriaOperator
      Return If(op Is Nothing, Nothing, op.Accept(Me))
    End Function
    Protected Overridable Function VisitOperand(op As OperandProperty) As CriteriaOperator Implements ICriteriaVisitor.VisitOperand
      Return op
    End Function
    Protected Overridable Function VisitValue(op As OperandValue) As CriteriaOperator Implements ICriteriaVisitor.VisitValue
      Return op
    End Function
    Protected Overridable Function VisitFunction(theOperator As FunctionOperator) As CriteriaOperator Implements ICriteriaVisitor.VisitFunction
      Return New FunctionOperator(theOperator.OperatorType, theOperator.Operands.Select(Function(o) AcceptOperator(o)))
    End Function
    Protected Overridable Function VisitGroup(theOperator As GroupOperator) As CriteriaOperator Implements ICriteriaVisitor.VisitGroup
      Return New GroupOperator(theOperator.OperatorType, theOperator.Operands.Select(Function(o) AcceptOperator(o)).ToArray())
    End Function
    Protected Overridable Function VisitBinary(theOperator As BinaryOperator) As CriteriaOperator Implements ICriteriaVisitor.VisitBinary
      Return New BinaryOperator(AcceptOperator(theOperator.LeftOperand), AcceptOperator(theOperator.RightOperand), theOperator.OperatorType)
    End Function
    Protected Overridable Function VisitUnary(theOperator As UnaryOperator) As CriteriaOperator Implements ICriteriaVisitor.VisitUnary
      Return New UnaryOperator(theOperator.OperatorType, AcceptOperator(theOperator.Operand))
    End Function
    Protected Overridable Function VisitIn(theOperator As InOperator) As CriteriaOperator Implements ICriteriaVisitor.VisitIn
      Return New InOperator(AcceptOperator(theOperator.LeftOperand), theOperator.Operands.Select(Function(o) AcceptOperator(o)))
    End Function
    Protected Overridable Function VisitBetween(theOperator As BetweenOperator) As CriteriaOperator Implements ICriteriaVisitor.VisitBetween
      Return New BetweenOperator(AcceptOperator(theOperator.TestExpression), AcceptOperator(theOperator.BeginExpression), AcceptOperator(theOperator.EndExpression))
    End Function
  End Class

  ''' <summary>Evaluates a criteria expression against one row, reading properties through a function.</summary>
  Public Class CriteriaEvaluator
    Private ReadOnly Read As Func(Of String, Object)
    Public Sub New(read As Func(Of String, Object))
      Me.Read = read
    End Sub

    ''' <summary>True when the row fits the criteria (Nothing fits everything).</summary>
    Public Function Fit(op As CriteriaOperator) As Boolean
      If op Is Nothing Then Return True
      Dim v = Eval(op)
      Return TypeOf v Is Boolean AndAlso CBool(v)
    End Function

    Public Function Eval(op As CriteriaOperator) As Object
      Select Case True
        Case TypeOf op Is OperandProperty
          Return Normalize(Read(DirectCast(op, OperandProperty).PropertyName))
        Case TypeOf op Is OperandValue
          Return Normalize(DirectCast(op, OperandValue).Value)
        Case TypeOf op Is GroupOperator
          Dim g = DirectCast(op, GroupOperator)
          If g.OperatorType = GroupOperatorType.And Then Return g.Operands.All(Function(o) Fit(o))
          Return g.Operands.Any(Function(o) Fit(o))
        Case TypeOf op Is UnaryOperator
          Dim u = DirectCast(op, UnaryOperator)
          Select Case u.OperatorType
            Case UnaryOperatorType.Not : Return Not Fit(u.Operand)
            Case UnaryOperatorType.IsNull : Return Eval(u.Operand) Is Nothing
            Case Else : Return -Convert.ToDecimal(Eval(u.Operand))
          End Select
        Case TypeOf op Is BinaryOperator
          Return EvalBinary(DirectCast(op, BinaryOperator))
        Case TypeOf op Is FunctionOperator
          Return EvalFunction(DirectCast(op, FunctionOperator))
        Case TypeOf op Is InOperator
          Dim io = DirectCast(op, InOperator)
          Dim v = Eval(io.LeftOperand)
          Return v IsNot Nothing AndAlso io.Operands.Any(Function(o)
                                                           Dim x = Eval(o)
                                                           Return x IsNot Nothing AndAlso Compare(v, x) = 0
                                                         End Function)
        Case TypeOf op Is BetweenOperator
          Dim bo = DirectCast(op, BetweenOperator)
          Dim v = Eval(bo.TestExpression)
          Dim b = Eval(bo.BeginExpression)
          Dim e = Eval(bo.EndExpression)
          Return v IsNot Nothing AndAlso b IsNot Nothing AndAlso e IsNot Nothing AndAlso Compare(v, b) >= 0 AndAlso Compare(v, e) <= 0
      End Select
      Throw New NotSupportedException(op.GetType().Name)
    End Function

    Private Shared Function Normalize(v As Object) As Object
      Return If(TypeOf v Is DBNull, Nothing, v)
    End Function

    Private Function EvalBinary(b As BinaryOperator) As Object
      Dim l = Eval(b.LeftOperand)
      Dim r = Eval(b.RightOperand)
      Select Case b.OperatorType
        Case BinaryOperatorType.Like
          If l Is Nothing OrElse r Is Nothing Then Return False
          Dim pattern = "^" & Text.RegularExpressions.Regex.Escape(CStr(r)).Replace("%", ".*").Replace("_", ".") & "$"
          Return Text.RegularExpressions.Regex.IsMatch(Convert.ToString(l), pattern, Text.RegularExpressions.RegexOptions.IgnoreCase)
        Case BinaryOperatorType.Plus, BinaryOperatorType.Minus, BinaryOperatorType.Multiply, BinaryOperatorType.Divide
          If l Is Nothing OrElse r Is Nothing Then Return Nothing
          If b.OperatorType = BinaryOperatorType.Plus AndAlso (TypeOf l Is String OrElse TypeOf r Is String) Then Return CStr(l) & CStr(r)
          Dim x = Convert.ToDecimal(l), y = Convert.ToDecimal(r)
          Select Case b.OperatorType
            Case BinaryOperatorType.Plus : Return x + y
            Case BinaryOperatorType.Minus : Return x - y
            Case BinaryOperatorType.Multiply : Return x * y
            Case Else : Return If(y = 0, Nothing, CObj(x / y))
          End Select
      End Select
      If l Is Nothing OrElse r Is Nothing Then
        If b.OperatorType = BinaryOperatorType.Equal Then Return l Is Nothing AndAlso r Is Nothing
        If b.OperatorType = BinaryOperatorType.NotEqual Then Return Not (l Is Nothing AndAlso r Is Nothing)
        Return False
      End If
      Dim c = Compare(l, r)
      Select Case b.OperatorType
        Case BinaryOperatorType.Equal : Return c = 0
        Case BinaryOperatorType.NotEqual : Return c <> 0
        Case BinaryOperatorType.Greater : Return c > 0
        Case BinaryOperatorType.GreaterOrEqual : Return c >= 0
        Case BinaryOperatorType.Less : Return c < 0
        Case Else : Return c <= 0
      End Select
    End Function

    ''' <summary>Numbers compare as numbers, dates as dates, anything else as text (ignoring case).</summary>
    Public Shared Function Compare(l As Object, r As Object) As Integer
      If IsNumber(l) AndAlso IsNumber(r) Then Return Convert.ToDecimal(l).CompareTo(Convert.ToDecimal(r))
      If TypeOf l Is Date OrElse TypeOf r Is Date Then
        Dim dl, dr As Date
        If Date.TryParse(Convert.ToString(l, Globalization.CultureInfo.InvariantCulture), Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.None, dl) AndAlso
           Date.TryParse(Convert.ToString(r, Globalization.CultureInfo.InvariantCulture), Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.None, dr) Then Return dl.CompareTo(dr)
      End If
      If IsNumber(l) OrElse IsNumber(r) Then
        Dim x, y As Decimal
        If Decimal.TryParse(Convert.ToString(l, Globalization.CultureInfo.InvariantCulture), Globalization.NumberStyles.Any, Globalization.CultureInfo.InvariantCulture, x) AndAlso
           Decimal.TryParse(Convert.ToString(r, Globalization.CultureInfo.InvariantCulture), Globalization.NumberStyles.Any, Globalization.CultureInfo.InvariantCulture, y) Then Return x.CompareTo(y)
      End If
      Return String.Compare(Convert.ToString(l), Convert.ToString(r), StringComparison.CurrentCultureIgnoreCase)
    End Function
    Private Shared Function IsNumber(v As Object) As Boolean
      Return TypeOf v Is Byte OrElse TypeOf v Is Short OrElse TypeOf v Is Integer OrElse TypeOf v Is Long OrElse TypeOf v Is Single OrElse TypeOf v Is Double OrElse TypeOf v Is Decimal
    End Function

    Private Function EvalFunction(f As FunctionOperator) As Object
      Dim args = f.Operands.Select(Function(o) Eval(o)).ToList()
      Dim text = Function(i As Integer) Convert.ToString(args(i))
      Select Case f.OperatorType
        Case FunctionOperatorType.Contains : Return args(0) IsNot Nothing AndAlso text(0).IndexOf(text(1), StringComparison.CurrentCultureIgnoreCase) >= 0
        Case FunctionOperatorType.StartsWith : Return args(0) IsNot Nothing AndAlso text(0).StartsWith(text(1), StringComparison.CurrentCultureIgnoreCase)
        Case FunctionOperatorType.EndsWith : Return args(0) IsNot Nothing AndAlso text(0).EndsWith(text(1), StringComparison.CurrentCultureIgnoreCase)
        Case FunctionOperatorType.IsNull : Return If(args.Count = 1, CObj(args(0) Is Nothing), If(args(0), args(1)))
        Case FunctionOperatorType.IsNullOrEmpty : Return args(0) Is Nothing OrElse text(0).Length = 0
        Case FunctionOperatorType.Trim : Return text(0).Trim()
        Case FunctionOperatorType.Len : Return text(0).Length
        Case FunctionOperatorType.Upper : Return text(0).ToUpper()
        Case FunctionOperatorType.Lower : Return text(0).ToLower()
        Case FunctionOperatorType.ToStr : Return text(0)
        Case FunctionOperatorType.Concat : Return String.Concat(args.Select(Function(a) Convert.ToString(a)))
        Case FunctionOperatorType.Substring : Return If(args.Count > 2, text(0).Substring(CInt(args(1)), CInt(args(2))), text(0).Substring(CInt(args(1))))
        Case FunctionOperatorType.Iif : Return If(Fit(f.Operands(0)), args(1), args(2))
      End Select
      ' None and Custom reach this throw. DevExpress evaluates a Custom node by calling the
      ' function registered under the name held in its first operand.
      Throw New NotSupportedException("Criteria function " & f.OperatorType.ToString() & " is not evaluated by this stand-in.")
    End Function
  End Class

  ''' <summary>Recursive descent parser of the criteria language: Or, And, Not, comparisons, Like, Is Null, + - * /, [Property], 'text', numbers, #date#, ?, True/False, Function(args).</summary>
  Friend Class CriteriaParser
    Private ReadOnly Text As String
    Private ReadOnly Parameters As Object()
    Private Pos As Integer
    Private ParamIndex As Integer

    Public Sub New(text As String, parameters As Object())
      Me.Text = text
      Me.Parameters = If(parameters, {})
    End Sub

    Public Function ParseAll() As CriteriaOperator
      Dim r = ParseOr()
      SkipWs()
      If Pos < Text.Length Then Throw New FormatException("Unexpected text at " & Pos & ": " & Text.Substring(Pos))
      Return r
    End Function

    Private Sub SkipWs()
      While Pos < Text.Length AndAlso Char.IsWhiteSpace(Text(Pos))
        Pos += 1
      End While
    End Sub
    Private Function PeekWord(word As String) As Boolean
      SkipWs()
      If String.Compare(Text, Pos, word, 0, word.Length, StringComparison.OrdinalIgnoreCase) <> 0 Then Return False
      Dim e = Pos + word.Length
      Return e >= Text.Length OrElse Not (Char.IsLetterOrDigit(Text(e)) OrElse Text(e) = "_"c)
    End Function
    Private Function TakeWord(word As String) As Boolean
      If Not PeekWord(word) Then Return False
      Pos += word.Length
      Return True
    End Function
    Private Function TakeSymbol(sym As String) As Boolean
      SkipWs()
      If String.CompareOrdinal(Text, Pos, sym, 0, sym.Length) <> 0 Then Return False
      Pos += sym.Length
      Return True
    End Function

    Private Function ParseOr() As CriteriaOperator
      Dim left = ParseAnd()
      While TakeWord("Or") OrElse TakeSymbol("||")
        left = New GroupOperator(GroupOperatorType.Or, left, ParseAnd())
      End While
      Return left
    End Function
    Private Function ParseAnd() As CriteriaOperator
      Dim left = ParseNot()
      While TakeWord("And") OrElse TakeSymbol("&&")
        left = New GroupOperator(GroupOperatorType.And, left, ParseNot())
      End While
      Return left
    End Function
    Private Function ParseNot() As CriteriaOperator
      If TakeWord("Not") OrElse TakeSymbol("!") Then Return New UnaryOperator(UnaryOperatorType.Not, ParseNot())
      Return ParseComparison()
    End Function
    Private Function ParseComparison() As CriteriaOperator
      Dim left = ParseAdditive()
      For Each kv In {("<>", BinaryOperatorType.NotEqual), ("!=", BinaryOperatorType.NotEqual), ("<=", BinaryOperatorType.LessOrEqual), (">=", BinaryOperatorType.GreaterOrEqual),
                      ("==", BinaryOperatorType.Equal), ("=", BinaryOperatorType.Equal), ("<", BinaryOperatorType.Less), (">", BinaryOperatorType.Greater)}
        If TakeSymbol(kv.Item1) Then Return New BinaryOperator(left, ParseAdditive(), kv.Item2)
      Next
      If TakeWord("Like") Then Return New BinaryOperator(left, ParseAdditive(), BinaryOperatorType.Like)
      Dim save = Pos
      Dim negate = TakeWord("Not")
      If negate AndAlso TakeWord("Like") Then Return New UnaryOperator(UnaryOperatorType.Not, New BinaryOperator(left, ParseAdditive(), BinaryOperatorType.Like))
      If TakeWord("In") Then
        If Not TakeSymbol("(") Then Throw New FormatException("( expected at " & Pos)
        Dim items As New List(Of CriteriaOperator)
        If Not TakeSymbol(")") Then
          Do
            items.Add(ParseAdditive())
          Loop While TakeSymbol(",")
          If Not TakeSymbol(")") Then Throw New FormatException(") expected at " & Pos)
        End If
        Dim inOp As CriteriaOperator = New InOperator(left, items)
        Return If(negate, New UnaryOperator(UnaryOperatorType.Not, inOp), inOp)
      End If
      If TakeWord("Between") Then
        Dim b, e As CriteriaOperator
        If TakeSymbol("(") Then
          b = ParseAdditive()
          If Not TakeSymbol(",") Then Throw New FormatException(", expected at " & Pos)
          e = ParseAdditive()
          If Not TakeSymbol(")") Then Throw New FormatException(") expected at " & Pos)
        Else
          b = ParseAdditive()
          If Not TakeWord("And") Then Throw New FormatException("And expected at " & Pos)
          e = ParseAdditive()
        End If
        Dim bt As CriteriaOperator = New BetweenOperator(left, b, e)
        Return If(negate, New UnaryOperator(UnaryOperatorType.Not, bt), bt)
      End If
      Pos = save
      If TakeWord("Is") Then
        Dim negated = TakeWord("Not")
        If Not TakeWord("Null") Then Throw New FormatException("Null expected at " & Pos)
        Dim isNull As CriteriaOperator = New UnaryOperator(UnaryOperatorType.IsNull, left)
        Return If(negated, New UnaryOperator(UnaryOperatorType.Not, isNull), isNull)
      End If
      Return left
    End Function
    Private Function ParseAdditive() As CriteriaOperator
      Dim left = ParseMultiplicative()
      Do
        If TakeSymbol("+") Then
          left = New BinaryOperator(left, ParseMultiplicative(), BinaryOperatorType.Plus)
        ElseIf TakeSymbol("-") Then
          left = New BinaryOperator(left, ParseMultiplicative(), BinaryOperatorType.Minus)
        Else
          Return left
        End If
      Loop
    End Function
    ''' <summary>
    ''' Only * and / are read at this level. DevExpress also parses % as modulo, but in this stub a
    ''' % is left unread and ParseAll fails on it.
    ''' </summary>
    Private Function ParseMultiplicative() As CriteriaOperator
      Dim left = ParsePrimary()
      Do
        If TakeSymbol("*") Then
          left = New BinaryOperator(left, ParsePrimary(), BinaryOperatorType.Multiply)
        ElseIf TakeSymbol("/") Then
          left = New BinaryOperator(left, ParsePrimary(), BinaryOperatorType.Divide)
        Else
          Return left
        End If
      Loop
    End Function
    Private Function ParsePrimary() As CriteriaOperator
      SkipWs()
      If Pos >= Text.Length Then Throw New FormatException("Unexpected end of criteria")
      Dim c = Text(Pos)
      If c = "("c Then
        Pos += 1
        Dim inner = ParseOr()
        If Not TakeSymbol(")") Then Throw New FormatException(") expected at " & Pos)
        Return inner
      End If
      If c = "-"c Then
        Pos += 1
        Return New UnaryOperator(UnaryOperatorType.Minus, ParsePrimary())
      End If
      If c = "["c Then
        Dim e = Text.IndexOf("]"c, Pos)
        If e < 0 Then Throw New FormatException("] expected")
        Dim name = Text.Substring(Pos + 1, e - Pos - 1)
        Pos = e + 1
        Return New OperandProperty(name)
      End If
      If c = "'"c Then
        Dim sb As New StringBuilder
        Pos += 1
        Do
          If Pos >= Text.Length Then Throw New FormatException("Unterminated string")
          If Text(Pos) = "'"c Then
            If Pos + 1 < Text.Length AndAlso Text(Pos + 1) = "'"c Then
              sb.Append("'"c)
              Pos += 2
            Else
              Pos += 1
              Exit Do
            End If
          Else
            sb.Append(Text(Pos))
            Pos += 1
          End If
        Loop
        Return New OperandValue(sb.ToString())
      End If
      If c = "#"c Then
        Dim e = Text.IndexOf("#"c, Pos + 1)
        If e < 0 Then Throw New FormatException("# expected")
        Dim d = Date.Parse(Text.Substring(Pos + 1, e - Pos - 1), Globalization.CultureInfo.InvariantCulture)
        Pos = e + 1
        Return New OperandValue(d)
      End If
      If c = "?"c Then
        Pos += 1
        Dim v = If(ParamIndex < Parameters.Length, Parameters(ParamIndex), Nothing)
        ParamIndex += 1
        Return New OperandValue(v)
      End If
      If Char.IsDigit(c) OrElse c = "."c Then
        Dim s = Pos
        While Pos < Text.Length AndAlso (Char.IsDigit(Text(Pos)) OrElse Text(Pos) = "."c)
          Pos += 1
        End While
        Dim num = Text.Substring(s, Pos - s)
        ' A literal with a dot becomes Decimal in this stub. DevExpress reads 1.5 as Double and
        ' needs an m suffix for Decimal, and this parser rejects that suffix as unexpected text.
        If num.Contains("."c) Then Return New OperandValue(Decimal.Parse(num, Globalization.CultureInfo.InvariantCulture))
        Dim l = Long.Parse(num, Globalization.CultureInfo.InvariantCulture)
        Return New OperandValue(If(l <= Integer.MaxValue, CObj(CInt(l)), CObj(l)))
      End If
      If Char.IsLetter(c) OrElse c = "_"c Then
        Dim s = Pos
        While Pos < Text.Length AndAlso (Char.IsLetterOrDigit(Text(Pos)) OrElse Text(Pos) = "_"c OrElse Text(Pos) = "."c)
          Pos += 1
        End While
        Dim word = Text.Substring(s, Pos - s)
        If word.Equals("True", StringComparison.OrdinalIgnoreCase) Then Return New OperandValue(True)
        If word.Equals("False", StringComparison.OrdinalIgnoreCase) Then Return New OperandValue(False)
        If word.Equals("Null", StringComparison.OrdinalIgnoreCase) Then Return New OperandValue(Nothing)
        If TakeSymbol("(") Then
          Dim args As New List(Of CriteriaOperator)
          If Not TakeSymbol(")") Then
            Do
              args.Add(ParseOr())
            Loop While TakeSymbol(",")
            If Not TakeSymbol(")") Then Throw New FormatException(") expected at " & Pos)
          End If
          Dim ft As FunctionOperatorType
          If Not [Enum].TryParse(word, True, ft) Then
            ft = FunctionOperatorType.Custom
            args.Insert(0, New OperandValue(word))
          End If
          Return New FunctionOperator(ft, args)
        End If
        Return New OperandProperty(word)
      End If
      Throw New FormatException("Unexpected character '" & c & "' at " & Pos)
    End Function
  End Class
End Namespace
