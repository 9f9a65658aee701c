' Edits a collection-valued property through reflection. Each method reads the property value,
' gets an IList from CreateEnumerable for the property's declared type, changes that list, and
' assigns it back with SetValue.
Imports Crono.Sql

Public Module ExtensionesDePropertyInfo

  ''' <summary> Agrega un elemento newItem al final de la lista de elementos de la propiedad enumerable. </summary>
  <System.Runtime.CompilerServices.Extension()>
  Public Sub AddNewItemInEnumerableProperty(prop As System.Reflection.PropertyInfo, instance As Object, newItem As Object)
    Dim ie As System.Collections.IEnumerable = prop.GetValue(instance)

    If ie Is Nothing Then
      ' A null property value is replaced by an empty source so that CreateEnumerable has
      ' something to build the list from.
      ie = prop.PropertyType.CreateEnumerable(New Object() {}, Nothing)
    End If

    Dim ilst As System.Collections.IList = prop.PropertyType.CreateEnumerable(ie, Nothing)
    ilst.Add(newItem)

    prop.SetValue(instance, ilst)
  End Sub


  <System.Runtime.CompilerServices.Extension()>
  Public Sub InsertItemInEnumerableProperty(prop As System.Reflection.PropertyInfo, instance As Object, item As Object, itemAt As Object)
    Dim ilst As System.Collections.IList = prop.PropertyType.CreateEnumerable(prop.GetValue(instance), Nothing)

    ' Removing the item first turns this into a move. The index of itemAt is then taken on the
    ' shortened list. For example, with [A,B,C], item A and itemAt C, the list becomes [B,C], the
    ' index is 1, and the insert at 2 gives [B,C,A].
    If ilst.Contains(item) Then
      ilst.Remove(item)
    End If

    ' If itemAt is absent, IndexOf returns -1, so the item is inserted at position 0.
    Dim index As Integer = ilst.IndexOf(itemAt)

    ilst.Insert(index + 1, item)

    prop.SetValue(instance, ilst)
  End Sub


  <System.Runtime.CompilerServices.Extension()>
  Public Sub RemoveItemInEnumerableProperty(prop As System.Reflection.PropertyInfo, instance As Object, item As Object)
    Dim ie As System.Collections.IEnumerable = prop.GetValue(instance)

    Dim ilst As System.Collections.IList = prop.PropertyType.CreateEnumerable(New Object() {}, Nothing)

    ' The comparison is by reference, so every occurrence of that exact instance is dropped while
    ' equal but distinct objects are kept.
    For Each element In ie
      If Not element Is item Then
        ilst.Add(element)
      End If
    Next

    prop.SetValue(instance, ilst)
  End Sub


  <System.Runtime.CompilerServices.Extension()>
  Public Sub ReplaceItemInEnumerableProperty(prop As System.Reflection.PropertyInfo, instance As Object, startItem As Object, finalItem As Object)
    Dim ie As System.Collections.IEnumerable = prop.GetValue(instance)

    Dim ilst As System.Collections.IList = prop.PropertyType.CreateEnumerable(ie, Nothing)

    ' Inserting before removing keeps finalItem at startItem's position. For example, replacing B
    ' in [A,B,C] gives [A,X,B,C] and then [A,X,C].
    ilst.Insert(ilst.IndexOf(startItem), finalItem)
    ilst.Remove(startItem)

    prop.SetValue(instance, ilst)
  End Sub

End Module
