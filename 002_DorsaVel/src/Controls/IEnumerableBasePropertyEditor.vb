' Edits enumerable properties in the property panel. The base editor has no value dialog and no
' display text. Instead it offers a New command that creates an item of the property's item type,
' appends it through the reflection helpers and then raises the value change. Only the
' PropertyInfo constructor builds that command, choosing its form once from the creator classes of
' the item type; the other constructors leave it Nothing. The non-generic subclass adds nothing,
' while the string subclass adds a multi-line text dialog that replaces the whole list.
Imports Crono.Sql
Imports DorsaVel.Paneles
Imports System.ComponentModel
Imports ValmeZo
Imports ValmeZo.Language
Imports System.Windows.Media
Imports System.Collections.Concurrent
Imports System.Windows
Imports DevExpress.Xpf.Ribbon

Namespace Controls
    ''' <summary>
    ''' T only fixes the value type of the base editor; the item types offered for creation are read
    ''' from the edited property at run time.
    ''' </summary>
    Public Class IEnumerableBasePropertyEditor(Of T As System.Collections.IEnumerable)
        Inherits PropertyEditor(Of T)

        ''' <summary>The New command of the list (Nothing when no item type can be created).</summary>
        Protected AddCommand As Comando
        ''' <summary>
        ''' Gives the list's item type: the generic argument of the editor's own Type when that is
        ''' an IEnumerable(Of X), otherwise that of the property type, otherwise Object.
        ''' </summary>
        Public ReadOnly Property TypeOfValues As Type
            Get
                If Type.IsSpecificTypeOf(GetType(IEnumerable(Of ))) Then
                    Return Type.GenericArgumentType
                ElseIf [Property]?.PropertyType?.GenericArgumentType IsNot Nothing Then
                    Return [Property].PropertyType.GenericArgumentType
                Else
                    Return GetType(Object)
                End If
            End Get
        End Property

        Public Overrides ReadOnly Property LabelForeground As Brush
            Get
                ' Greys the label when the item type has no creator classes. With no generic
                ' argument the null chain yields Nothing, which is not True, so the normal
                ' foreground is kept.
                If [Property]?.PropertyType?.GenericArgumentType?.CreatorClasses.IsNullOrEmpty = True Then
                    Return DisabledForeground
                Else
                    Return MyBase.LabelForeground
                End If
            End Get
        End Property

        Public Sub New(obj As Object)
            MyBase.New(obj)
        End Sub

        Public Sub New(obj As Object, node As InstanceNode)
            MyBase.New(obj, node)
        End Sub

        Public Sub New(prop As System.Reflection.PropertyInfo, obj As Object, node As InstanceNode)
            MyBase.New(prop, obj, node)
            Dim gt = prop.PropertyType.GenericArgumentType
            ' EngineAction items are picked through the job-type panel rather than from creator
            ' classes.
            If gt Is GetType(EngineAction) Then
                AddCommand = New Comando(Literals._New, Sub() AddNewAction())
            ElseIf gt IsNot Nothing Then
                Dim ltt = gt.CreatorClasses
                ' Example: one creator class gives a New command that creates it directly, and 5
                ' give a New menu with 5 sub-commands labelled by SDLOrName. Counts above 20 open
                ' a node-selection panel instead of a long menu, and none leaves AddCommand
                ' Nothing.
                If ltt.Count = 1 Then
                    AddCommand = New Comando(Literals._New, Sub() AddNewItemOf(ltt.Single()))
                ElseIf ltt.Count > 20 Then
                    AddCommand = New Comando(Literals._New, Sub() AddNewItem())
                ElseIf ltt.Count > 0 Then
                    AddCommand = New Comando(Literals._New, ltt.Select(Function(creatorType) New Comando(creatorType.SDLOrName, Sub() AddNewItemOf(creatorType))))
                End If
            End If
        End Sub

        ''' <summary>
        ''' Returns Nothing because this editor changes the list only through its commands; the
        ''' string subclass overrides this with a dialog.
        ''' </summary>
        Public Overrides Function ShowEditor(t As Type) As Object
            Return Nothing
        End Function

        Private Sub AddNewAction()
            Dim jobType = PanelNewJob.SelectJobType
            If jobType IsNot Nothing Then
                AddNewItemOf(jobType)
            End If
        End Sub

        Private Sub AddNewItem()
            ' Offers the same creator classes as the constructor, wrapped as NodoType nodes; when
            ' no node comes back, nothing is added.
            Dim lt = [Property].PropertyType.GenericArgumentType.CreatorClasses.Select(Function(c) New NodoType(c))
            Dim selectedNode = PanelSeleccionNodo.SelectSingleNode(Of NodoType)(New PanelSeleccionNodoOptions(Of NodoType)(lt) With {.Title = Literals.SelectTheType})
            If selectedNode IsNot Nothing Then
                AddNewItemOf(selectedNode.Type)
            End If
        End Sub

        Public Overrides Function Commands() As IEnumerable(Of Comando)
            If AddCommand IsNot Nothing Then
                Return {AddCommand, ClearCommand}
            Else
                Return {ClearCommand}
            End If
        End Function

        Private Sub AddNewItemOf(itemType As Type)
            ' A Nothing result adds nothing to the list.
            Dim newValue = CreateNewValueOf(itemType, [Property].PropertyType.GenericArgumentType)
            If newValue IsNot Nothing Then
                AddNewItem(newValue)
            End If
        End Sub

        Public Sub AddNewItem(newItem As Object)
            ' Appends to the property on Item, then raises the change so views refresh.
            ExtensionesDePropertyInfo.AddNewItemInEnumerableProperty([Property], Item, newItem)
            RaiseValueChanged()
        End Sub

        Public Sub InsertNode(node As InstanceNode, nodeAt As InstanceNode)
            ' Places node's instance at the position of nodeAt's instance in the same list
            ' property.
            ExtensionesDePropertyInfo.InsertItemInEnumerableProperty([Property], Item, node.Instance, nodeAt.Instance)
            RaiseValueChanged()
        End Sub

        Private Function CreateNewValueOf(itemType As Type, genericType As Type) As Object
            ' Types with no dedicated editor, or only the SDL editor, are built with their own
            ' constructor. Otherwise a throw-away editor is built and its dialog supplies the
            ' value. Either way CreateFrom converts the result to the list's item type.
            Dim gt = ExtensionesDeType.GetEditorType(itemType)
            If gt Is Nothing OrElse gt Is GetType(SDLPropertyEditor) Then
                Return Crono.Sql.ExtensionesDeType.CreateFrom(genericType, itemType.InvokeConstructor(), Nothing)
            Else
                ' New Object(0) {} is a one-element array holding Nothing, so the editor's
                ' single-object constructor is called.
                Dim pe = CType(gt.InvokeConstructor(New Object(0) {}), PropertyEditor)
                Return Crono.Sql.ExtensionesDeType.CreateFrom(genericType, pe?.ShowEditor(itemType), Nothing)
            End If
        End Function

        Public Overrides Function DisplayText() As String
            Return String.Empty
        End Function
    End Class

    ''' <summary>
    ''' Editor for non-generic IEnumerable properties; all behaviour comes from the base editor.
    ''' </summary>
    Public Class IEnumerablePropertyEditor
        Inherits IEnumerableBasePropertyEditor(Of System.Collections.IEnumerable)
        Public Sub New(obj As Object)
            MyBase.New(obj)
        End Sub

        Public Sub New(obj As Object, node As InstanceNode)
            MyBase.New(obj, node)
        End Sub

        Public Sub New(prop As System.Reflection.PropertyInfo, obj As Object, node As InstanceNode)
            MyBase.New(prop, obj, node)
        End Sub
    End Class

    Public Class IEnumerableOfStringPropertyEditor
        Inherits IEnumerableBasePropertyEditor(Of System.Collections.Generic.IEnumerable(Of String))
        Public Sub New(obj As Object)
            MyBase.New(obj)
        End Sub

        Public Sub New(obj As Object, node As InstanceNode)
            MyBase.New(obj, node)
        End Sub

        Public Sub New(prop As System.Reflection.PropertyInfo, obj As Object, node As InstanceNode)
            MyBase.New(prop, obj, node)
        End Sub

        Public Overrides Function ShowEditor(t As Type) As Object
            ' Each string becomes one line, and a Nothing list gives empty text.
            Dim text = String.Join(vbNewLine, Value.EmptyIfNull)
            Dim panel = New PanelTexto(text, New PanelTextOptions() With {.Title = [Property]?.Name, .Size = New Size(350, 400)})
            If VentanaBase.MostrarVentana(panel) Then
                ' On OK, trailing whitespace is trimmed and blank lines are dropped, so "a  ", "",
                ' "b" gives "a", "b". The result is a deferred LINQ query over the panel's lines.
                Return panel.Texto.Lineas.Select(Function(linea) New With {.linea = linea, .txt = linea.TrimEndWhitespaces}).Where(
                        Function(a) Not a.txt.IsNullOrEmpty).Select(Function(a) a.txt)
            Else
                ' A cancelled dialog returns Value unchanged.
                Return Value
            End If
        End Function

        ''' <summary>
        ''' Adds EditCommand so the text dialog is reachable next to New and Clear.
        ''' </summary>
        Public Overrides Function Commands() As IEnumerable(Of Comando)
            If AddCommand IsNot Nothing Then
                Return {AddCommand, EditCommand, ClearCommand}
            Else
                Return {EditCommand, ClearCommand}
            End If
        End Function
    End Class
End Namespace
