' Holds the operand expressions of one predicate, the Predicate given to the constructor, as an
' observable collection that reshapes itself to fit that predicate's operator. AddNewExpression
' wraps incoming values as SydadexExpression objects. AsignarExpresiones replaces the whole
' content and then calls AdaptarColeccionSegunOperador, which trims or pads the items, or swaps
' them for a single Query or MultiPredicate. The insert, remove, set and clear overrides hook each
' item's events to the owner, set its parent and keep a cached select-all item. BeginUpdate and
' EndUpdate bracket batches: while updating, notifications are suppressed, and EndUpdate sends one
' Reset.
Option Explicit On
Option Strict On

Imports System.Collections.ObjectModel
Imports System.Collections.Specialized
Imports System.Linq
Imports Sydadex.Sql

Partial Public Class Expresiones
    Inherits ObservableCollection(Of SydadexExpression)

    ''' <summary>
    ''' Cached select-all item in the collection, or Nothing; FindSelectAll refreshes it and the
    ''' item overrides keep it current.
    ''' </summary>
    Private _SelectAllExpresion As SydadexExpression
    Public ReadOnly Property ContainsSelectAll() As Boolean
        Get
            Return _SelectAllExpresion IsNot Nothing
        End Get
    End Property

    Private Sub FindSelectAll()
        _SelectAllExpresion = Me.FirstOrDefault(Function(exp) exp.IsSelectAll)
    End Sub

    Private ReadOnly Instruccion As Predicate
    Sub New(p As Predicate)
        Me.Instruccion = p
    End Sub

    Public Sub AddNewExpression(obj As Object)
        If EsExpresionSydadexAnalysis(obj) Then
            MyBase.Add(DirectCast(obj, SydadexExpression))
        ElseIf TypeOf obj Is Query Then
            ' A Query is stored as its clone, not as the instance passed in.
            MyBase.Add(DirectCast(
                       DirectCast(obj, Query).Clone(), SydadexExpression))
        ElseIf TypeOf obj Is ISydadexConsulta Then
            ' Other ISydadexConsulta values are converted through the last entry of CreatorClasses
            ' for Query, and the result is cast to SydadexExpression.
            Dim sydadexExp As Object = GetType(Query).CreatorClasses().Last().TryCreateFrom(obj)
            MyBase.Add(DirectCast(sydadexExp, SydadexExpression))
        ElseIf TypeOf obj IsNot IExpression Then
            MyBase.Add(New SydadexExpression(obj))
        Else
            If obj IsNot Nothing Then
                Dim expression As IExpression = DirectCast(obj, IExpression)
                If expression.IsPredicate Then
                    MyBase.Add(Predicate.CreatePredicate(expression))
                ElseIf expression.IsConstant OrElse expression.IsSelectAll OrElse expression.IsNull Then
                    MyBase.Add(New SydadexExpression(expression.GetExpressionValue()))
                Else
                    MyBase.Add(New SydadexExpression(expression))
                End If
            End If
        End If
    End Sub

    Private _IsUpdating As Boolean

    Public Sub AsignarExpresiones(valores As IEnumerable(Of Object))
        ' Ignored while a batch is open, because BeginUpdate would throw.
        If Not _IsUpdating Then
            BeginUpdate()

            Me.Clear()

            For Each value As Object In valores
                AddNewExpression(value)
            Next

            EndUpdate()

            ' Runs after EndUpdate because it opens its own batch, so listeners receive two Reset
            ' notifications.
            AdaptarColeccionSegunOperador()

        End If
    End Sub

    Private Shared Function EsExpresionSydadexAnalysis(value As Object) As Boolean
        Return TypeOf value Is SydadexExpression OrElse
                 TypeOf value Is PredicateBase OrElse
                 TypeOf value Is Query
    End Function

    Public Function Valores() As IEnumerable(Of Object)
        Return Me.Select(Function(exp) exp.Value)
    End Function

    Public Function ContainsValue(obj As Object) As Object
        Return Valores().Contains(obj)
    End Function

    Private ReadOnly Property SingleExpressionIsQuery() As Boolean
        Get
            Return Me.Count = 1 AndAlso TypeOf Me.Single() Is Query
        End Get
    End Property

    Private ReadOnly Property SingleExpressionIsMultipredicate() As Boolean
        Get
            Return Me.Count = 1 AndAlso TypeOf Me.Single() Is MultiPredicate
        End Get
    End Property

    Private ReadOnly Property PredicateOperatorIsThat() As Boolean
        Get
            Return (New OperatorType() {OperatorType.That, OperatorType.ThatNot}).Contains(Me.Instruccion.Operator)
        End Get
    End Property

    Friend Sub AdaptarColeccionSegunOperador()

        BeginUpdate()

        ' Query operators need exactly one Query item, and That/ThatNot need exactly one
        ' MultiPredicate; an existing single item of the right kind is left alone.
        If PredicateOperatorIsQuery Then
            If Not SingleExpressionIsQuery Then
                SetQueryExpression()
            End If
        ElseIf PredicateOperatorIsThat Then
            If Not SingleExpressionIsMultipredicate Then
                SetMultiPredicateExpression()
            End If
        Else
            EliminarExpresionesEspeciales()
            ' Non-list, non-simple operators are padded with empty expressions up to their minimum
            ' count.
            If Not Me.Instruccion.Operator.EsLista() AndAlso Not Me.Instruccion.Operator.EsSimple() Then
                While Me.Count < Me.Instruccion.Operator.MinimoSubInstrucciones()
                    MyBase.Add(New SydadexExpression())
                End While
            End If
            If Not Me.Instruccion.Operator.EsLista() And
             Not Me.Instruccion.Operator.EsEspecial() Then
                ' Between keeps only the lowest and highest operand. They are ordered by position
                ' in the business item's list of values, where a failed lookup counts as -1, or
                ' otherwise by their SQL text. Example: with the list [1, 3, 5] and operands 5, 1,
                ' 3, the order is 1, 3, 5, so 3 is removed. A single operand is both first and
                ' last and stays.
                If Me.Instruccion.Operator = OperatorType.Between Then
                    Dim primerValor As SydadexExpression
                    Dim segundoValor As SydadexExpression
                    Dim ordenarPorListaValores As IExpression = Me.Instruccion.BusinessItem?.OrderByListaValores()
                    Dim ordenados As List(Of SydadexExpression)
                    If ordenarPorListaValores IsNot Nothing Then
                        Dim posiciones = Me.Instruccion.BusinessItem.TryListOfValues
                        ordenados = Me.OrderBy(
                            Function(exp)
                                Return [Try](Of Integer)(
                                    Function() posiciones.IndexOf(exp.Value), -1)
                            End Function).ToList
                    Else
                        ordenados = Me.OrderBy(Of String)(
                           Function(exp)
                               Return exp.SydadexSql
                           End Function).ToList
                    End If
                    segundoValor = ordenados.LastOrDefault
                    primerValor = ordenados.FirstOrDefault()
                    Dim valoresSobrantes = Me.Where(
                        Function(exp)
                            Return Not (New SydadexExpression() {segundoValor, primerValor}).Contains(exp)
                        End Function).ToList

                    For Each sobrante In valoresSobrantes
                        Me.Remove(sobrante)
                    Next
                Else
                    Dim minimoSubInstrucciones = Me.Instruccion.Operator.MinimoSubInstrucciones()
                    ' Extra operands are cut back to the minimum, keeping the first ones. Example:
                    ' with a minimum of 2 and 5 items, the last 3 are removed. When 1000 or more
                    ' are extra, the first items are copied, the collection is cleared and they
                    ' are re-added, instead of removing the rest one by one.
                    If Me.Count > minimoSubInstrucciones Then
                        If Me.Count - minimoSubInstrucciones < 1000 Then
                            While (Me.Count > minimoSubInstrucciones)
                                Me.Remove(Me.Last)
                            End While
                        Else
                            Dim lista = Me.Take(minimoSubInstrucciones).ToList
                            Me.Clear()
                            lista.ForEach(Sub(item) MyBase.Add(item))
                        End If
                    End If
                End If
            End If
        End If

        EndUpdate()

    End Sub

    Private Sub SetMultiPredicateExpression()
        Me.Clear()

        MyBase.Add(New MultiPredicate)

    End Sub

    Private Sub SetQueryExpression()
        Me.Clear()

        Dim consulta As New Query()

        MyBase.Add(consulta)

        ' The new Query starts with the predicate's left part as its column when there is one.
        Dim pred As IQueryPredicate = Me.Instruccion

        If pred?.LeftPart IsNot Nothing Then
            consulta.Columns.AddColumna(pred.LeftPart)
        End If

    End Sub

    Private Sub EliminarExpresionesEspeciales()
        ' The list is materialised first so that removing items does not disturb the enumeration.
        For Each expEspecial In Me.Where(Function(e) TypeOf e Is Query Or TypeOf e Is MultiPredicate).ToList
            MyBase.Remove(expEspecial)
        Next
    End Sub

    Protected Overrides Sub InsertItem(i As Integer, p As SydadexExpression)
        PrepareToInsert(p)

        ' When the operator caps its operands and the collection already holds its minimum count,
        ' the oldest item is dropped so the count stays the same. The index is reduced by one
        ' because an earlier item went away. Notifications are held back only if no batch was
        ' already open.
        If Me.Instruccion.Operator.TieneMaximoDeInstrucciones() AndAlso Me.Count > 0 AndAlso Count = Me.Instruccion.Operator.MinimoSubInstrucciones() Then
            Dim begin = BeginUpdateIfNotAlready()
            RemoveAt(0)
            MyBase.InsertItem(i - 1, p)
            If begin Then
                EndUpdate()
            End If
        Else
            ' Inserting any item first removes an existing select-all, and i is decremented to
            ' allow for it.
            If ContainsSelectAll Then
                MyBase.Remove(Me._SelectAllExpresion)
                i -= 1
            End If
            MyBase.InsertItem(i, p)
        End If

        If p.IsSelectAll Then
            Me._SelectAllExpresion = p
        End If

    End Sub

    Protected Overrides Sub RemoveItem(index As Integer)
        Dim exp = Me.Item(index)
        ' Captured before PrepareToRemove, which clears the cache, so that the cache can be
        ' rebuilt from the remaining items.
        Dim isSelectAll As Boolean = exp Is Me._SelectAllExpresion
        PrepareToRemove(exp)
        MyBase.RemoveItem(index)
        If isSelectAll Then
            FindSelectAll()
        End If
    End Sub

    ''' <summary>
    ''' Every inserted item reports to the owner predicate: value changes go to the select-all
    ''' check, IActualizador requests go to ActualizarPredicado, and its parent becomes the
    ''' predicate.
    ''' </summary>
    Private Sub PrepareToInsert(exp As SydadexExpression)
        If TypeOf exp Is IActualizador Then
            AddHandler DirectCast(exp, IActualizador).RequestUpdateEvent, AddressOf ActualizarPredicado
        End If
        AddHandler exp.ExpressionChanged, AddressOf OnExpressionValueChanged
        exp.ParentExpression = Me.Instruccion
    End Sub

    ''' <summary>
    ''' Mirrors PrepareToInsert by detaching the same handlers, so removed items no longer notify
    ''' this collection.
    ''' </summary>
    Private Sub PrepareToRemove(exp As SydadexExpression)
        If exp Is _SelectAllExpresion Then
            _SelectAllExpresion = Nothing
        End If
        RemoveHandler exp.ExpressionChanged, AddressOf OnExpressionValueChanged
        If TypeOf exp Is IActualizador Then
            RemoveHandler exp.Cast(Of IActualizador).RequestUpdateEvent, AddressOf ActualizarPredicado
        End If
    End Sub

    Protected Overrides Sub SetItem(index As Integer, item As SydadexExpression)
        ' An index equal to Count has no previous item to detach.
        If index < Count Then
            Dim exp = Me.Item(index)
            PrepareToRemove(exp)
        End If

        PrepareToInsert(item)
        MyBase.SetItem(index, item)
        If item.IsSelectAll Then
            Me._SelectAllExpresion = item
        End If
    End Sub

    Protected Overrides Sub ClearItems()
        Me.ForEach(Sub(item) PrepareToRemove(item))
        MyBase.ClearItems()
    End Sub

    Private Sub OnExpressionValueChanged(sender As SydadexExpression)
        ' AndAlso binds tighter than OrElse. A rescan happens when an item takes the SelectAll
        ' value, or when the cached item stops holding it.
        If sender.Value Is SelectAll.Value OrElse
        sender Is Me._SelectAllExpresion AndAlso Not sender.Value Is SelectAll.Value Then
            FindSelectAll()
        End If
    End Sub

    Private Sub ActualizarPredicado(sender As Object, e As EventArgs)
        Instruccion.NotifySomePropertiesMightHaveChanges(sender, e)
    End Sub

    ''' <summary>
    ''' Batches cannot nest: a second BeginUpdate throws, so internal callers use
    ''' BeginUpdateIfNotAlready.
    ''' </summary>
    Public Sub BeginUpdate()
        If _IsUpdating Then
            Throw New Exception(Language.Literals.CollectionAlreadyBeingUpdatedExceptionMessage)
        Else
            _IsUpdating = True
        End If
    End Sub

    Private Function BeginUpdateIfNotAlready() As Boolean
        If _IsUpdating Then
            Return False
        Else
            BeginUpdate()
            Return True
        End If
    End Function

    ''' <summary>
    ''' While updating, both the collection event and the owner predicate's notification are
    ''' skipped.
    ''' </summary>
    Protected Overrides Sub OnCollectionChanged(e As NotifyCollectionChangedEventArgs)
        If Not _IsUpdating Then
            MyBase.OnCollectionChanged(e)
            ActualizarPredicado(Me, EventArgs.Empty)
        End If
    End Sub

    ''' <summary>
    ''' Clears the flag before raising Reset, so the Reset reaches listeners and the predicate.
    ''' </summary>
    Public Sub EndUpdate()
        _IsUpdating = False
        OnCollectionChanged(New NotifyCollectionChangedEventArgs(NotifyCollectionChangedAction.Reset))
    End Sub

End Class
