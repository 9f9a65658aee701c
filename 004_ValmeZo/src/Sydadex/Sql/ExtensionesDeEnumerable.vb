Imports System.IO
Imports System.Runtime.CompilerServices

Namespace Global.Sydadex.Sql

    ''' <summary>
    ''' Sequences and texts: empty tests and nulls; sequences joined into text and walked as trees.
    ''' </summary>
    Public Module ExtensionesDeEnumerable

#Region "Empty texts"

        <Extension>
        Public Function IsNullOrEmpty(text As String) As Boolean
            Return String.IsNullOrEmpty(text)
        End Function

        <Extension>
        Public Function IsNotNullOrEmpty(text As String) As Boolean
            Return Not String.IsNullOrEmpty(text)
        End Function

        <Extension>
        Public Function NotIsNullOrEmpty(text As String) As Boolean
            Return Not String.IsNullOrEmpty(text)
        End Function

        ''' <summary>
        ''' True for Nothing, "" and a text of only spaces.
        ''' </summary>
        <Extension>
        Public Function IsNullOrEmptyOrSpaces(text As String) As Boolean
            Return String.IsNullOrWhiteSpace(text)
        End Function

        <Extension>
        Public Function IsEmpty(text As String) As Boolean
            Return String.IsNullOrEmpty(text)
        End Function

        <Extension>
        Public Function EmptyIfNull(text As String) As String
            Return If(text, String.Empty)
        End Function

        <Extension>
        Public Function EmptyStringIfNull(text As String) As String
            Return If(text, String.Empty)
        End Function

        <Extension>
        Public Function NullIfEmpty(text As String) As String
            Return If(String.IsNullOrEmpty(text), Nothing, text)
        End Function

        ''' <summary>
        ''' DBNull.Value for Nothing, so it can go to the database as a parameter.
        ''' </summary>
        <Extension>
        Public Function DbNullIfNull(text As String) As Object
            Return If(text Is Nothing, CObj(DBNull.Value), text)
        End Function

#End Region

        ''' <summary>
        ''' The items in their order, but each after the items it references (a table after the tables
        ''' its foreign keys name, a view after the views it reads), as a script that creates them needs;
        ''' each item comes once, a cycle included.
        ''' </summary>
        <Extension>
        Public Function ReferencedFirst(Of T)(items As IEnumerable(Of T), referenced As Func(Of T, IEnumerable(Of T))) As List(Of T)
            Dim ordered As New List(Of T), visited As New HashSet(Of T), add As Action(Of T) = Nothing
            add = Sub(x)
                      If Not visited.Add(x) Then Return
                      referenced(x).ToList.ForEach(add)
                      ordered.Add(x)
                  End Sub
            items.ToList.ForEach(add)
            Return ordered
        End Function

        ''' <summary>
        ''' A sequence of unknown item type, or an empty one for Nothing.
        ''' </summary>
        <Extension>
        Public Function EmptyIfNull(items As IEnumerable) As IEnumerable
            Return If(items, Array.Empty(Of Object))
        End Function

        <Extension>
        Public Function EmptyIfNull(Of T)(items As IEnumerable(Of T)) As IEnumerable(Of T)
            Return If(items, Enumerable.Empty(Of T))
        End Function

        <Extension>
        Public Function EmptyIfNull(Of T)(items As List(Of T)) As List(Of T)
            Return If(items, New List(Of T))
        End Function

        <Extension>
        Public Function EmptyIfNull(Of T)(items As T()) As T()
            Return If(items, Array.Empty(Of T))
        End Function

        <Extension>
        Public Function IsNullOrEmpty(items As IEnumerable) As Boolean
            Return items Is Nothing OrElse Not items.GetEnumerator().MoveNext()
        End Function

        <Extension>
        Public Function IsNotNullOrEmpty(items As IEnumerable) As Boolean
            Return Not items.IsNullOrEmpty()
        End Function

        <Extension>
        Public Function IsEmpty(items As IEnumerable) As Boolean
            Return items.IsNullOrEmpty()
        End Function

        <Extension>
        Public Function IsNotEmpty(items As IEnumerable) As Boolean
            Return Not items.IsNullOrEmpty()
        End Function

        ''' <summary>
        ''' Nothing for an empty list, so that it is not written to the documents.
        ''' </summary>
        <Extension>
        Public Function NullIfEmpty(Of TCollection As ICollection)(items As TCollection) As TCollection
            Return If(items Is Nothing OrElse items.Count = 0, Nothing, items)
        End Function

        ''' <summary>
        ''' The first item that is not Nothing, as T (Nothing when there is none).
        ''' </summary>
        <Extension>
        Public Function FirstNotNull(Of T)(items As IEnumerable) As T
            If items Is Nothing Then Return Nothing
            For Each item In items
                If item IsNot Nothing Then Return CType(item, T)
            Next
            Return Nothing
        End Function

        ''' <summary>
        ''' True when any of the texts is among the others (ignoring case).
        ''' </summary>
        <Extension>
        Public Function ContainsAny(items As IEnumerable(Of String), others As IEnumerable(Of String)) As Boolean
            If items Is Nothing OrElse others Is Nothing Then Return False
            Dim known = New HashSet(Of String)(others.Where(Function(o) o IsNot Nothing), StringComparer.OrdinalIgnoreCase)
            Return items.Any(Function(i) i IsNot Nothing AndAlso known.Contains(i))
        End Function

        <Extension>
        Public Function SkipNulls(Of T)(items As IEnumerable(Of T)) As IEnumerable(Of T)
            Return items.EmptyIfNull().Where(Function(i) i IsNot Nothing)
        End Function

        ''' <summary>
        ''' The first item of that type, or Nothing when there is none.
        ''' </summary>
        <Extension>
        Public Function FirstOrDefaultOfType(Of T)(items As IEnumerable) As T
            Return items.EmptyIfNull().OfType(Of T)().FirstOrDefault()
        End Function

        ''' <summary>
        ''' The texts that are neither Nothing nor "".
        ''' </summary>
        <Extension>
        Public Function SkipEmpties(items As IEnumerable(Of String)) As IEnumerable(Of String)
            Return items.EmptyIfNull().Where(Function(i) Not String.IsNullOrEmpty(i))
        End Function

        ''' <summary>
        ''' The items followed by the new one (a Nothing sequence counts as empty).
        ''' </summary>
        <Extension>
        Public Function Attach(Of T)(items As IEnumerable(Of T), item As T) As IEnumerable(Of T)
            Return items.EmptyIfNull().Concat({item}).ToList()
        End Function

        ''' <summary>
        ''' Every item of type T in the sequence and, one level after another, in the children that
        ''' the function gives for each.
        ''' </summary>
        <Extension>
        Public Function AllRecursive(Of T)(items As IEnumerable, children As Func(Of T, IEnumerable)) As IEnumerable(Of T)
            Dim result As New List(Of T)
            Dim seen As New HashSet(Of Object)(ReferenceEqualityComparer.Instance)
            Dim pending As New Queue(Of T)(If(items, Array.Empty(Of Object)).OfType(Of T))
            While pending.Count > 0
                Dim item = pending.Dequeue()
                If item Is Nothing OrElse Not seen.Add(item) Then Continue While
                result.Add(item)
                For Each child In If(children(item), Array.Empty(Of Object)).OfType(Of T)
                    pending.Enqueue(child)
                Next
            End While
            Return result
        End Function

        <Extension>
        Public Function Ordered(Of T)(items As IEnumerable(Of T)) As IEnumerable(Of T)
            Return items.EmptyIfNull().OrderBy(Function(i) i).ToList()
        End Function

        <Extension>
        Public Function MinOrDefault(Of T)(items As IEnumerable(Of T)) As T
            Return items.EmptyIfNull().OrderBy(Function(i) i).FirstOrDefault()
        End Function

        <Extension>
        Public Function ContainsInsensitive(items As IEnumerable(Of String), text As String) As Boolean
            Return items.EmptyIfNull().Contains(text, StringComparer.OrdinalIgnoreCase)
        End Function

        ''' <summary>
        ''' The texts of all the sequences, each once (ignoring case).
        ''' </summary>
        <Extension>
        Public Function UnionMany(items As IEnumerable(Of IEnumerable(Of String))) As IEnumerable(Of String)
            Return items.EmptyIfNull().SelectMany(Function(i) i.EmptyIfNull()).Distinct(StringComparer.OrdinalIgnoreCase).ToList()
        End Function

        <Extension>
        Public Function ToStringSet(items As IEnumerable(Of String)) As ConcurrentStringSet
            Dim result As New ConcurrentStringSet
            result.AddRange(items)
            Return result
        End Function

        ''' <summary>
        ''' The files, each once (the same full path ignoring case).
        ''' </summary>
        <Extension>
        Public Function DistinctFiles(files As IEnumerable(Of FileInfo)) As IEnumerable(Of FileInfo)
            Return files.SkipNulls().GroupBy(Function(f) f.FullName, StringComparer.OrdinalIgnoreCase).Select(Function(g) g.First()).ToList()
        End Function

        ''' <summary>
        ''' The distinct values of a column of the rows, in the order they first appear.
        ''' </summary>
        <Extension>
        Public Function DistinctValues(rows As IEnumerable(Of DataRow), columnName As String) As List(Of Object)
            Return rows.EmptyIfNull().Select(Function(r) r(columnName)).Distinct().ToList()
        End Function

        <Extension>
        Public Function ToLower(items As IEnumerable(Of String)) As IEnumerable(Of String)
            Return items.EmptyIfNull().Select(Function(i) i?.ToLower()).ToList()
        End Function

        <Extension>
        Public Function ToStringList(items As IEnumerable(Of String)) As StringList
            Return New StringList(items.EmptyIfNull())
        End Function

        ''' <summary>
        ''' True when every one of the others is among the items (ignoring case).
        ''' </summary>
        <Extension>
        Public Function ContainsAll(items As IEnumerable(Of String), others As IEnumerable(Of String)) As Boolean
            Dim setOfItems As New HashSet(Of String)(items.EmptyIfNull(), StringComparer.OrdinalIgnoreCase)
            Return others.EmptyIfNull().All(Function(o) setOfItems.Contains(o))
        End Function

#Region "Joins"

        ''' <summary>
        ''' The texts joined by the separator (the separator first, as in String.Join).
        ''' </summary>
        Public Function Join(separator As String, items As IEnumerable(Of String)) As String
            Return String.Join(separator, items.EmptyIfNull())
        End Function

        <Extension>
        Public Function Join(Of T)(items As IEnumerable(Of T), separator As String) As String
            Return String.Join(separator, Texts(items))
        End Function

        Private Function Texts(Of T)(items As IEnumerable(Of T)) As IEnumerable(Of String)
            Return items.EmptyIfNull().Select(Function(i) If(i Is Nothing, String.Empty, i.ToString()))
        End Function

        <Extension>
        Public Function JoinComma(Of T)(items As IEnumerable(Of T)) As String
            Return String.Join(", ", Texts(items))
        End Function

        ''' <summary>
        ''' One item a line, a comma at the end of every line but the last.
        ''' </summary>
        <Extension>
        Public Function JoinCommaLines(Of T)(items As IEnumerable(Of T)) As String
            Return String.Join("," & vbCrLf, Texts(items))
        End Function

        <Extension>
        Public Function JoinSpace(Of T)(items As IEnumerable(Of T)) As String
            Return String.Join(" ", Texts(items))
        End Function

        <Extension>
        Public Function JoinLines(Of T)(items As IEnumerable(Of T)) As String
            Return String.Join(vbCrLf, Texts(items))
        End Function

        ''' <summary>
        ''' The items separated by an empty line.
        ''' </summary>
        <Extension>
        Public Function JoinSpacedLines(Of T)(items As IEnumerable(Of T)) As String
            Return String.Join(vbCrLf & vbCrLf, Texts(items))
        End Function

        ''' <summary>
        ''' The conditions joined by AND, one a line.
        ''' </summary>
        <Extension>
        Public Function JoinANDLines(Of T)(items As IEnumerable(Of T)) As String
            Return String.Join(vbCrLf & "AND ", Texts(items))
        End Function

        ''' <summary>
        ''' The conditions joined by AND in one line.
        ''' </summary>
        <Extension>
        Public Function JoinAND(Of T)(items As IEnumerable(Of T)) As String
            Return String.Join(" AND ", Texts(items))
        End Function

#End Region

    End Module

End Namespace
