' Extension methods over collections and sequences: typed conversion of non-generic collections,
' equality and duplicate checks, in-place reordering of lists, searches that return -1 when
' nothing matches, unique-name and path-tree builders, and lazy iterators that filter or trim
' sequences. The methods are independent of each other and keep no shared state. Load and Shuffle
' change the list they receive, and most of the rest build new lists or sequences.
Imports Sydadex
Imports Sydadex.Sql
Imports System.Collections.ObjectModel
Imports System.Reflection

Public Module ExtensionesDeEnumerable

  <Runtime.CompilerServices.Extension()>
  Public Function CollectionItems(Of T)(c As ICollection) As List(Of T)
    ' Every element is cast to T while the list is built, so an element of another type throws
    ' InvalidCastException there.
    Return CType(c, IEnumerable).Cast(Of Object).Select(Function(i) CType(i, T)).ToList
  End Function
  <Runtime.CompilerServices.Extension()>
  Public Function MaxOrDefault(Of T)(items As IEnumerable(Of T)) As T
    ' Sorts the whole sequence descending with the default comparer and takes the first, so an
    ' empty sequence gives the default of T.
    Return items.OrderByDescending(Function(i) i).FirstOrDefault
  End Function

  ''' <summary>
  ''' Devuelve True si las colecciones tienen los mismos elementos en el mismo orden
  ''' </summary>
  <Runtime.CompilerServices.Extension()>
  Public Function TieneLoMismo(i1 As IEnumerable, i2 As IEnumerable) As Boolean
    ' Two Nothing collections also count as different, not equal.
    If i1 Is Nothing Or i2 Is Nothing Then Return False
    Dim l1 = i1.Cast(Of Object).ToList
    Dim l2 = i2.Cast(Of Object).ToList
    If l1.Count <> l2.Count Then Return False
    For n = 0 To l1.Count - 1
      ' Elements are compared with SydadexConvert.IsEqual, not by reference.
      If Not SydadexConvert.IsEqual(l1(n), l2(n)) Then Return False
    Next
    Return True
  End Function

  <Runtime.CompilerServices.Extension()>
  Public Function TieneRepetidos(Of T)(lista As List(Of T)) As Boolean
    ' Uses the default equality of T and stops at the first repeat. Each check scans the items
    ' found so far, so the cost grows with the square of the length.
    Dim encontrados As New List(Of T)
    For Each elem In lista
      If encontrados.Contains(elem) Then Return True
      encontrados.Add(elem)
    Next
    Return False
  End Function

  <Runtime.CompilerServices.Extension()>
  Public Sub Load(i1 As IList, i2 As IEnumerable)
    ' The snapshots let items be removed from i1 while looping without breaking the enumeration.
    Dim l1 = i1.Cast(Of Object).ToList
    Dim l2 = i2.Cast(Of Object).ToList
    For Each obj In l1
      If Not l2.Contains(obj) Then i1.Remove(obj)
    Next
    Dim n = 0
    For Each obj In l2
      If i1.Count <= n Then
        i1.Add(obj)
      ElseIf i1(n) IsNot obj Then
        If l1.Contains(obj) Then
          i1.Remove(obj)
        End If
        i1.Insert(n, obj)
      End If
      n += 1
    Next
  End Sub

  <Runtime.CompilerServices.Extension()>
  Public Function Contains(source As IEnumerable, value As Object) As Boolean
    ' A Nothing source gives False. A receiver with its own Contains method, such as List(Of T),
    ' binds to that method instead of this one.
    If source IsNot Nothing Then
      For Each obj In source
        If SydadexConvert.IsEqual(obj, value) Then Return True
      Next
    End If
    Return False
  End Function

  <Runtime.CompilerServices.Extension()>
  Public Function TakeWhileFromEnd(Of TSource)(
  ByVal source As IEnumerable(Of TSource),
  ByVal predicate As Func(Of TSource, Boolean)) _
  As IEnumerable(Of TSource)

    ' Items come out last to first. Example: [1,2,3,4] with x > 2 gives [4,3].
    Return source.Reverse.TakeWhile(predicate)

  End Function

  <System.Runtime.CompilerServices.Extension()>
  Public Function Shuffle(Of T)(list As List(Of T)) As List(Of T)
    ' Walks n down from the last index and swaps each slot with a slot k taken from 0 to n,
    ' shuffling the list in place. The same list is returned.
    Dim n As Int32 = list.Count
    While n > 1
      n -= 1
      Dim k As Int32 = Random.NextInteger(n + 1)
      Dim value As T = list(k)
      list(k) = list(n)
      list(n) = value
    End While
    Return list
  End Function
  ''' <summary>
  ''' Devuelve -1 si no lo encuentra
  ''' </summary>
  ''' <remarks>
  ''' Usar IList.IndexOf no porque puede existir el elemento dentro de la lista varias veces.
  ''' Y se desea encontrar la posición que le corresponde según la busqueda y no una ya presente.
  ''' </remarks>
  <Runtime.CompilerServices.Extension()>
  Public Function IndexOf(Of T As Class)(items As IEnumerable(Of T), item As T) As Integer
    Dim index = 0
    For Each i In items
      ' Matches through ExtensionesDeObject_Sql.IsEqual and returns the first position that
      ' compares equal.
      If ExtensionesDeObject_Sql.IsEqual(item, i) Then Return index
      index += 1
    Next
    Return -1
  End Function
  <Runtime.CompilerServices.Extension()>
  Public Function LastNotNull(items As IEnumerable) As Object
    ' Reads the whole sequence and gives Nothing when it is empty or every element is Nothing.
    Dim result As Object = Nothing
    For Each i In items
      If i IsNot Nothing Then result = i
    Next
    Return result
  End Function
  <Runtime.CompilerServices.Extension()>
  Public Sub ForEach(Of TSource)(
  ByVal items As IEnumerable(Of TSource),
  ByVal action As Action(Of TSource))
    ' The sequence is copied first, so the action can change the source collection without
    ' invalidating the loop.
    For Each i In items.ToList
      action.Invoke(i)
    Next
  End Sub
  <Runtime.CompilerServices.Extension()>
  Public Function FirstNotNull(Of TSource)(items As IEnumerable(Of TSource)) As TSource
    ' The cast to non-generic IEnumerable binds the call to an overload taking IEnumerable instead
    ' of recursing into this one.
    Return CType(items, IEnumerable).FirstNotNull(Of TSource)
  End Function

  <System.Runtime.CompilerServices.Extension()>
  Public Function ToExpressionDictionary(list As IEnumerable(Of ISqlVariable)) As ExpressionDictionary
    Dim dic As New ExpressionDictionary
    For Each sqlVariable In list
      ' Each variable becomes an entry keyed by its Name and holding its Expression.
      dic.Add(sqlVariable.Name, sqlVariable.Expression)
    Next
    Return dic
  End Function

  <Runtime.CompilerServices.Extension()>
  Public Function Union(Of T)(enumerableOfEnumerable As IEnumerable(Of IEnumerable(Of T))) As IEnumerable(Of T)
    Dim items = enumerableOfEnumerable.SkipNulls
    Return items.SelectMany(Function(a) a).SkipNulls
  End Function

  <Runtime.CompilerServices.Extension()>
  Public Function ToAccessiblePath(paths As IEnumerable(Of String), Optional onlyTop As Boolean = False) As AccessiblePath
    Dim result As New AccessiblePath
    result.Path = String.Empty
    result.IsAllowed = True
    result.Items = {}
    ' Paths without a trailing slash are passed to every full AddSubParts call as the file list.
    Dim idOnlyFiles = paths.Where(Function(p) Not p.EndsWith("/")).ToList
    For Each path In paths
      Dim parts = path.PathPartsNotNull
      ' An empty leading part is dropped before the parts are used.
      If parts.FirstOrDefault.IsNullOrEmpty Then parts = parts.Skip(1)
      ' With onlyTop, a single-part path is added whole and a deeper path adds only its first part
      ' with no files. Example: "a/b" adds just "a".
      If Not onlyTop OrElse parts.Count = 1 Then
        result.AddSubParts(parts, idOnlyFiles)
      ElseIf parts.Count > 1 Then
        result.AddSubParts({parts.First}, {})
      End If
    Next
    Return result
  End Function


  <Runtime.CompilerServices.Extension()>
    Public Function ToList(Of T)(
      enumerable As System.Collections.IEnumerable
    ) As List(Of T)
    Return enumerable.
        Cast(Of Object).
        Select(Function(item) CType(item, T)).
        ToList
  End Function

  <Runtime.CompilerServices.Extension()>
  Public Sub AddRange(list As Collections.IList, enumerable As Collections.IEnumerable)
    For Each item In enumerable
      list.Add(item)
    Next
  End Sub

  ''' <summary>
  ''' Devuelve el primer objeto de la colección o nothing si está vacía o hay más de uno
  ''' </summary>
  <System.Runtime.CompilerServices.Extension()>
  Public Function SingleIfOnlyOne(Of T)(enumeration As IEnumerable(Of T)) As T
    ' Reading at most two elements tells one apart from several without enumerating the rest.
    Dim firstTwo = enumeration.Take(2).Select(Function(i) i).ToList
    If firstTwo.Count = 1 Then
      Return firstTwo.Single
    Else
      Return Nothing
    End If
  End Function

  <System.Runtime.CompilerServices.Extension()>
  Public Function FindIndex(Of T)(enumeration As IEnumerable(Of T), predicate As Predicate(Of T)) As Integer
    Dim index = 0
    For Each item In enumeration
      If predicate(item) Then Return index
      index += 1
    Next
    ' No match gives -1.
    Return -1
  End Function

  <System.Runtime.CompilerServices.Extension()>
  Public Function SelectMany(Of T)(enumeration As IEnumerable(Of IEnumerable(Of T))) As IEnumerable(Of T)
    Return enumeration.SelectMany(Function(items) items)
  End Function

  <System.Runtime.CompilerServices.Extension()>
  Public Function Backwards(Of T)(enumeration As IEnumerable(Of T)) As IEnumerable(Of T)
    ' Copies the sequence before reversing it, so the source is left unchanged.
    Dim list = enumeration.ToList
    list.Reverse()
    Return list
  End Function

  <System.Runtime.CompilerServices.Extension()>
  Public Function ConcatOne(Of T)(items As IEnumerable(Of T), item As T) As IEnumerable(Of T)
    Return items.EmptyIfNull.Concat(New T() {item})
  End Function

  <System.Runtime.CompilerServices.Extension()>
  Public Function ExceptOne(Of T)(items As IEnumerable(Of T), item As T) As IEnumerable(Of T)
    ' Except also drops repeats, so duplicates left in items collapse to one.
    Return items.EmptyIfNull.Except(New T() {item})
  End Function

  <Runtime.CompilerServices.Extension()>
  Public Function NextAvaliableName(Of T)(collection As IEnumerable(Of T), selector As Func(Of T, String), referencia As String) As String
    ' Example: with names "Informe" and "Informe (1)" and reference "Informe", this gives "Informe
    ' (2)".
    Return NextAvaliableName(collection, selector, referencia, referencia & " ({0})")
  End Function
  <Runtime.CompilerServices.Extension()>
  Public Function NextAvaliableName(Of T)(collection As IEnumerable(Of T), selector As Func(Of T, String), referencia As String, pattern As String) As String
    Dim names = collection.Select(selector).ToList
    ' Comparison uses String equality, so case matters. The pattern must contain {0}.
    If Not names.Contains(referencia) Then Return referencia
    Dim formatCandidate = Function(n As Integer) String.Format(pattern, n)
    Dim candidate = 1
    Do While names.Contains(formatCandidate(candidate))
      candidate += 1
    Loop
    Return formatCandidate(candidate)
  End Function

  <System.Runtime.CompilerServices.Extension()>
  Public Function AllSqls(requests As IEnumerable(Of SydadexSqlExecutionRequest)) As IEnumerable(Of String)
    ' Flattens the items of all requests, drops items without a StartDate and orders the rest by
    ' it. Items with the same date keep their order.
    Return requests.Select(Function(q) q.Items).SelectMany.
        Where(Function(req) req.StartDate IsNot Nothing).
        OrderBy(Function(req) req.StartDate).
        Select(Function(req) req.Sql)
  End Function

  ''' <summary>
  ''' Devuelve el primer resultado distinto de Nothing de las funciones de la colección
  ''' </summary>
  <Runtime.CompilerServices.Extension()>
  Public Function GetFirstNotNull(Of T)(source As IEnumerable(Of Func(Of T))) As T
    ' Nothing entries are skipped. Functions run in order and stop at the first non-Nothing
    ' result. For a value type T every result counts as not Nothing, so the first function's value
    ' is returned.
    For Each item In source.EmptyIfNull
      If item IsNot Nothing Then
        Dim result = item.Invoke
        If result IsNot Nothing Then Return result
      End If
    Next
    Return Nothing
  End Function

  <Runtime.CompilerServices.Extension()>
  Public Iterator Function Distinct(Of TSource, TResult)(
  source As IEnumerable(Of TSource),
  selector As Func(Of TSource, TResult)
) As IEnumerable(Of TSource)
    ' Keeps the first element for each key, lazily. Keys use default equality and are searched
    ' linearly.
    Dim group As New List(Of TResult)
    For Each i In source
      Dim s = selector.Invoke(i)
      If Not group.Contains(s) Then
        group.Add(s)
        Yield i
      End If
    Next
  End Function

  ''' <summary>
  ''' Itera todos los elementos de una enumerable menos el ultimo
  ''' </summary>
  <Runtime.CompilerServices.Extension()>
  Public Iterator Function AllButLast(Of T)(all As IEnumerable(Of T)) As IEnumerable(Of T)
    ' Each element is yielded only once the next one arrives, so the last element is never
    ' yielded. An empty or one-element input gives nothing.
    Dim first = True
    Dim previous As T
    For Each current In all
      If first Then
        first = False
      Else
        Yield previous
      End If
      previous = current
    Next
  End Function
End Module
