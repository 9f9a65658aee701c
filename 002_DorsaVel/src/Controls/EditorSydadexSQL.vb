Imports ValmeZo

Namespace Controls
  ''' <summary>
  ''' The SydadexSQL editor under its current name: the same control as <see cref="EditorCronoSQL"/>,
  ''' so views naming either one get the same editor and casts to both names work.
  ''' As a formula editor it also takes the expression its text parses to (<see cref="SydadexExpression"/>:
  ''' the description of the business item it names is the editor's tooltip) and the tree of the names
  ''' a formula may use (<see cref="RootNode"/>: offered in the context menu; the name chosen is
  ''' inserted at the caret, as a double-click on its node inserts it).
  ''' </summary>
  Public Class EditorSydadexSQL
    Inherits EditorCronoSQL

    Public Shared ReadOnly SydadexExpressionProperty As DependencyProperty = DependencyProperty.Register("SydadexExpression", GetType(ValmeZo.SydadexExpression), GetType(EditorSydadexSQL), New FrameworkPropertyMetadata(Nothing, Sub(d, e) CType(d, EditorSydadexSQL).ToolTip = CType(e.NewValue, ValmeZo.SydadexExpression)?.BusinessItem?.Description))
    Public Shared ReadOnly RootNodeProperty As DependencyProperty = DependencyProperty.Register("RootNode", GetType(Nodo), GetType(EditorSydadexSQL))

    Public Property SydadexExpression As ValmeZo.SydadexExpression
      Get
        Return GetValue(SydadexExpressionProperty)
      End Get
      Set(value As ValmeZo.SydadexExpression)
        SetValue(SydadexExpressionProperty, value)
      End Set
    End Property

    Public Property RootNode As Nodo
      Get
        Return GetValue(RootNodeProperty)
      End Get
      Set(value As Nodo)
        SetValue(RootNodeProperty, value)
      End Set
    End Property

    ''' <summary>
    ''' Levels of the tree the menu shows below RootNode; each is loaded on the way, as expanding
    ''' it in a tree would.
    ''' </summary>
    Private Const MenuLevels As Integer = 3

    Protected Overrides Sub OnPreparePopupMenu(menuInfo As EditorPopupMenuInfo)
      MyBase.OnPreparePopupMenu(menuInfo)
      Dim names = If(RootNode Is Nothing, Nothing, NodeCommands(RootNode, MenuLevels))
      If names IsNot Nothing AndAlso names.Count > 0 Then menuInfo.Menu.Items.Add(CrearBarItem(New Comando(ValmeZo.Language.Literals.PassToFormula, names)))
    End Sub

    ''' <summary>
    ''' One command per child node: a sub-menu for a node with children, otherwise the insertion
    ''' of its drop text. Nodes with neither are left out.
    ''' </summary>
    Private Function NodeCommands(node As Nodo, levels As Integer) As List(Of Comando)
      node.LoadIfNeeded(False)
      Dim result As New List(Of Comando)
      For Each child In node.Items.OfType(Of Nodo)
        Dim children = If(levels > 1, NodeCommands(child, levels - 1), Nothing)
        If children IsNot Nothing AndAlso children.Count > 0 Then
          result.Add(New Comando(child.Texto, children) With {.Icono = child.Icono})
        ElseIf Not String.IsNullOrEmpty(child.TextoDrop) Then
          Dim text = child.TextoDrop
          result.Add(New Comando(child.Texto, Sub() Source.Insert(text, False)) With {.Icono = child.Icono})
        End If
      Next
      Return result
    End Function
  End Class
End Namespace
