Imports System.Runtime.CompilerServices
Imports Crono.Sql
Public Module ExtensionesDeDictionary

    ''' <summary>
    ''' Obtiene las claves de un diccionario
    ''' </summary>
    ''' <typeparam name="T1">Tipo de las claves</typeparam>
    ''' <typeparam name="T2">Tipo de los datos del diccionario</typeparam>
    ''' <param name="dic">Diccionario al que se va a extraer las claves</param>
    ''' <returns>Colección con las claves del diccionario</returns>
    <Extension()> Function AllKeys(Of T1, T2)(dic As Dictionary(Of T1, T2)) As IEnumerable(Of T1)
        ' Lazy projection over the live key collection. It reflects later changes, and changing
        ' dic during enumeration throws.
        Return dic.Keys.Select(Function(c) c)
    End Function

    ''' <summary>
    ''' Asigna o crea un valor al diccionario, en caso de que tenga dicha clave
    ''' Si no está definido, no se define la clave
    ''' Sirve para añadir claves opcionales en los diccionarios usados para almacena respuestas JSON, de manera que si son nulos,
    ''' no aparezcan en la respuesta
    ''' </summary>
    ''' <param name="dic">Diccionario al que asignar o crear el valor</param>
    ''' <param name="key">Clave a buscar o crear</param>
    ''' <param name="value">Valor</param>
    <Extension()> Sub [Set](dic As Sydadex.Sql.Dictionary, key As String, value As Object)
        ' Removing first lets an existing key be overwritten. Passing Nothing leaves the key
        ' absent, so null values never reach the output.
        If dic.ContainsKey(key) Then dic.Remove(key)
        If value IsNot Nothing Then dic.Add(key, value)
    End Sub
    <Extension()> Private Function [Get](dic As ExpressionDictionary, key As String) As Object
        ' Returns Nothing for a null dictionary, a null key or a missing key instead of throwing.
        If dic Is Nothing OrElse key Is Nothing OrElse Not dic.ContainsKey(key) Then Return Nothing
        Return dic(key)
    End Function

    ''' <summary>
    ''' Obtiene el valoe de una clave de un Idictionary
    ''' </summary>
    ''' <typeparam name="T">Tipo de la respuesta</typeparam>
    ''' <param name="dic">Diccionario al que recuperar la clave</param>
    ''' <param name="key">Clave a recuperar</param>
    ''' <returns>Contenido de la clave, como objeto del tipo indicado</returns>
    <Extension()> Function [Get](Of T)(dic As IDictionary, key As String) As T
        ' Missing keys yield the default for T. Present values go through CreateFrom, so they are
        ' converted to T rather than cast.
        If dic Is Nothing OrElse key Is Nothing OrElse Not dic.Contains(key) Then Return Sydadex.Sql.ExtensionesDeType.DefaultValue(GetType(T))
        Return CreateFrom(GetType(T), dic(key), Nothing)
    End Function

    ''' <summary>
    ''' Obtiene el valor de un registro del diccionario
    ''' </summary>
    ''' <typeparam name="T">Tipo a devolver en el registro del diccionario</typeparam>
    ''' <param name="dic"></param>
    ''' <param name="key">Clave del registro a devolver</param>
    ''' <returns></returns>
    ''' <remarks>Si no existe la clave devuelve el valor Nothing para el tipo de dato T, salvo en tipos scalares (integer, decimal, etc.) que es cero, string vacío, etc.</remarks>
    <Extension()> Function ItemOrNothing(Of T)(dic As StringDictionary(Of T), key As String) As T
        ' A missing key returns Nothing for T, meaning zero, False or a null reference.
        If dic.ContainsKey(key) Then Return dic(key)
        Return Nothing
    End Function

    ''' <summary>
    ''' Obtiene un valor de un diccionario, o devuelve un valor predeterminado si no existe
    ''' </summary>
    ''' <typeparam name="TKey">Tipo de clave del diccionario</typeparam>
    ''' <typeparam name="TValue">Tipo de los valores del diccionario</typeparam>
    ''' <param name="dic">Diccionario base</param>
    ''' <param name="key">Clave a buscar</param>
    ''' <param name="defaultValue">Valor a devolver si la clave no existe o si el diccionario es nulo</param>
    ''' <returns>Devuelve el valor de esa clave del diccionario, o el valor por defecto si no existe la clave o el diccionario es nulo</returns>
    ''' <remarks>Equivalente a = If(dic Is Nothing OrElse Not dic.ContainsKey(key), defaultValue, dic(key))</remarks>
    <Runtime.CompilerServices.Extension>
    Public Function GetIfExists(Of TKey, TValue)(dic As IDictionary(Of TKey, TValue), key As TKey, Optional defaultValue As TValue = Nothing) As TValue
        ' A null dictionary gives defaultValue. The key is looked up twice, once by ContainsKey
        ' and once by the indexer.
        Return If(dic IsNot Nothing AndAlso dic.ContainsKey(key), dic(key), defaultValue)
    End Function

    ''' <summary>
    ''' Convierte un par de claves/valor de un diccionario en una asignación de una clave a un valor: [key] = [value]
    ''' </summary>
    ''' <param name="keyValuePair"></param>
    ''' <returns>[key]=[value]</returns>
    ''' <remarks>key es encorchetado/comillado para evitar las palabras reservadas de sql</remarks>
    <Runtime.CompilerServices.Extension>
    Function ToAssignationString(keyValuePair As KeyValuePair(Of String, Object)) As String
        Dim k = keyValuePair.Key.EncorchetaSiToca
        Return $"{k}={ValueSql(keyValuePair)}"
    End Function

    ''' <summary>
    ''' Obtiene el valor del KeyValuePair como string sqlizado
    ''' </summary>
    ''' <param name="keyValuePair"></param>
    ''' <returns></returns>
    <Runtime.CompilerServices.Extension>
    Function ValueSql(keyValuePair As KeyValuePair(Of String, Object)) As String
        Dim o = keyValuePair.Value
        ' Nothing is serialized as DBNull.Value, so a null value becomes a SQL null in the
        ' assignment.
        If o Is Nothing Then o = DBNull.Value
        Return CronoConvert.CronoSerialize(o)
    End Function
    <Runtime.CompilerServices.Extension>
    Private Function ToPredicateString(keyValuePair As KeyValuePair(Of String, Object)) As String
        Dim o = keyValuePair.Value
        ' In SQL, "= NULL" never matches, so null and DBNull values become IS NULL instead of an
        ' assignment.
        If (o Is Nothing Or o Is DBNull.Value) Then
            Dim k = keyValuePair.Key.EncorchetaSiToca
            Return $"{k} IS NULL"
        Else
            Return keyValuePair.ToAssignationString
        End If
    End Function
    ''' <summary>
    ''' Convierte un diccionario de claves/valor a un predicado con and
    ''' </summary>
    ''' <param name="dic"></param>
    ''' <returns>Devuelve una cadena en la que and separa cada condición [key] = [value]</returns>
    <Runtime.CompilerServices.Extension>
    Function ToCronoSqlPredicate(dic As StringDictionary(Of Object)) As String
        ' Each pair becomes one condition joined with AND, in the dictionary's enumeration order.
        Return dic.Select(Function(kv) kv.ToPredicateString).JoinANDLines
    End Function

    ''' <summary>
    ''' Obtiene el valor de una clave de un IDictionary
    ''' </summary>
    ''' <typeparam name="T"></typeparam>
    ''' <param name="dic">Diccionario al que recuperar la clave</param>
    ''' <param name="key">Nombre de la clave</param>
    ''' <returns>Item con el valor del diccionario para esa clave, o el Default(T) si no existe</returns>
    <Runtime.CompilerServices.Extension>
    Function GetItem(Of T)(dic As StringDictionary(Of Object), key As String) As T
        ' A missing key returns Nothing, which is zero or False for value types.
        If dic.ContainsKey(key) Then Return dic(key)
        Return Nothing
    End Function

    ''' <summary>
    ''' Obtiene el valor de una clave de un IDictionary, en el que se sabe que ese valor será un diccionario
    ''' </summary>
    ''' <param name="dic">Diccionario al que recuperar la clave</param>
    ''' <param name="key">Nombre de la clave que debe apuntar a un diccionario</param>
    ''' <returns>Item con el valor del diccionario para esa clave, o el Default(T) si no existe</returns>
    <Runtime.CompilerServices.Extension>
    Function GetDictionary(dic As StringDictionary(Of Object), key As String) As StringDictionary(Of Object)
        Return dic.GetItem(Of StringDictionary(Of Object))(key)
    End Function

    ''' <summary>
    ''' Obtiene el valor de una clave de un IDictionary, en el que se sabe que ese valor será un array
    ''' </summary>
    ''' <param name="dic">Diccionario al que recuperar la clave</param>
    ''' <param name="key">Nombre de la clave que debe apuntar a un array</param>
    ''' <returns>Item con el valor del diccionario para esa clave, o el Default(T) si no existe</returns>
    <Runtime.CompilerServices.Extension>
    Function GetArray(Of T)(dic As StringDictionary(Of Object), key As String) As IEnumerable(Of T)
        Return dic.GetItem(Of IEnumerable(Of T))(key)
    End Function

    ''' <summary>
    ''' Obtiene el valor de una clave de un IDictionary, en el que se sabe que ese valor será un array de diccionarios
    ''' </summary>
    ''' <param name="dic">Diccionario al que recuperar la clave</param>
    ''' <param name="key">Nombre de la clave que debe apuntar a un array de diccionarios</param>
    ''' <returns>Item con el valor del diccionario para esa clave, o el Default(T) si no existe</returns>
    <Runtime.CompilerServices.Extension>
    Function GetDictionaryArray(dic As StringDictionary(Of Object), key As String) As IEnumerable(Of StringDictionary(Of Object))
        Return dic.GetArray(Of StringDictionary(Of Object))(key)
    End Function

    ''' <summary>
    ''' Añade al diccionario actual un diccionario Object asociado al nombre de clave especificado. Devuelve este diccionario añadido para poder seguir usándolo.
    ''' </summary>
    ''' <param name="dic"></param>
    ''' <param name="dicName"></param>
    ''' <returns></returns>
    <Runtime.CompilerServices.Extension>
    Function AddDictionary(dic As Dictionary(Of String, Object), dicName As String) As Dictionary(Of String, Object)
        Dim o As New Dictionary(Of String, Object)
        ' Dictionary.Add throws ArgumentException if dicName already exists. The child is stored
        ' by reference, so entries added to the returned dictionary appear in the parent.
        dic.Add(dicName, o)
        Return o
    End Function

    ''' <summary>
    ''' Añade al diccionario un valor si el valor no es Nothing
    ''' </summary>
    ''' <param name="dic"></param>
    ''' <param name="key"></param>
    ''' <param name="value"></param>
    <Runtime.CompilerServices.Extension>
    Sub AddIfNotNull(dic As Dictionary(Of String, Object), key As String, value As Boolean?)
        ' Stores the unwrapped Boolean, not the nullable. Nothing adds no key.
        If value IsNot Nothing Then dic.Add(key, value.Value)
    End Sub

    ''' <summary>
    ''' Añade al diccionario un valor si el valor no es Nothing
    ''' </summary>
    ''' <param name="dic"></param>
    ''' <param name="key"></param>
    ''' <param name="value"></param>
    <Runtime.CompilerServices.Extension>
    Sub AddIfNotNull(dic As Dictionary(Of String, Object), key As String, value As Object)
        ' Unlike Set, an existing key is not replaced; Add throws on a duplicate.
        If value IsNot Nothing Then dic.Add(key, value)
    End Sub

    ''' <summary>
    ''' Crea una lista de diccionarios en el diccionario parámetro y la devuelve
    ''' </summary>
    ''' <param name="dic">Diccionario al que añadir la lista de diccionarios</param>
    ''' <param name="dicName">Nombre de la lista de diccionarios en el diccionario</param>
    ''' <returns>La lista añadida al diccionario</returns>
    <Extension()> Function AddListOfDictionaries(dic As Dictionary(Of String, Object), dicName As String) As List(Of Dictionary(Of String, Object))
        Dim a As New List(Of Dictionary(Of String, Object))
        ' Same rule as AddDictionary: a duplicate name throws, and the returned list is the one
        ' held by dic.
        dic.Add(dicName, a)
        Return a
    End Function

    <Extension>
    Iterator Function IteratorValues(Of T)(dic As IDictionary) As IEnumerable(Of T)
        ' Lazy: values are read and converted to T only while the caller enumerates, and the
        ' dictionary must not change meanwhile.
        For Each val As T In dic.Values
            Yield val
        Next
    End Function

    ''' <summary>
    ''' Removes the key when the dictionary has it.
    ''' </summary>
    <Extension()> Sub RemoveIfExists(Of TKey, TValue)(dic As IDictionary(Of TKey, TValue), key As TKey)
        If dic IsNot Nothing AndAlso key IsNot Nothing AndAlso dic.ContainsKey(key) Then dic.Remove(key)
    End Sub

End Module
