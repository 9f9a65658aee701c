' Gives a WPF CollectionView a typed surface: current item, filter, MoveCurrentTo and enumeration
' work with T, while the base view still does the filtering, current-item tracking and
' enumeration. Filter adapts between Predicate(Of T) and the base Predicate(Of Object) in both
' directions, and the nested enumerator converts each base item to T as it is read.
Imports System.Windows.Data

Public Class GenericCollectionView(Of T)
    Inherits CollectionView
    Implements IEnumerable(Of T)
    Public Sub New(collection As IEnumerable(Of T))
        MyBase.New(collection)
    End Sub

    Public Shadows ReadOnly Property CurrentItem As T
        Get
            ' The untyped base item is converted to T; when there is no current item this gives
            ' Nothing, which is the default value for a value type.
            Return MyBase.CurrentItem
        End Get
    End Property

    Public Shadows Property Filter As Predicate(Of T)
        Get
            If MyBase.Filter Is Nothing Then Return Nothing
            ' Each read returns a new wrapper around the base filter, so two reads are never the
            ' same delegate, and setting a returned wrapper back adds one more layer of wrapping.
            Return Function(obj As T) MyBase.Filter(obj)
        End Get
        Set(value As Predicate(Of T))
            If value Is Nothing Then
                MyBase.Filter = Nothing
            Else
                ' The base view calls the wrapper with each item as Object, and the item is
                ' converted to T before the typed predicate sees it.
                MyBase.Filter = Function(obj As Object) value(obj)
            End If
        End Set
    End Property

    Public Shadows Function MoveCurrentTo(item As T) As Boolean
        Return MyBase.MoveCurrentTo(item)
    End Function


    Private Function GetGenericEnumerator() As Generic.IEnumerator(Of T) Implements IEnumerable(Of T).GetEnumerator
        ' Wraps the untyped base enumerator, so a For Each over T visits the same filtered and
        ' ordered items the view itself shows.
        Return New CollectionViewEnumerator(Of T)(MyBase.GetEnumerator)
    End Function

    Private Class CollectionViewEnumerator(Of R)
        Implements IEnumerator(Of R)

        Private ReadOnly BaseEnumerator As System.Collections.IEnumerator

        Public Sub New(enumerator As System.Collections.IEnumerator)
            Me.BaseEnumerator = enumerator
        End Sub

        Public ReadOnly Property Current As R Implements IEnumerator(Of R).Current
            Get
                ' Converted from Object to R on every read; the typed and untyped Current both
                ' read the same base position.
                Return BaseEnumerator.Current
            End Get
        End Property

        Private ReadOnly Property Current1 As Object Implements IEnumerator.Current
            Get
                Return BaseEnumerator.Current
            End Get
        End Property

        Public Sub Reset() Implements IEnumerator.Reset
            Me.BaseEnumerator.Reset()
        End Sub

        Public Function MoveNext() As Boolean Implements IEnumerator.MoveNext
            Return Me.BaseEnumerator.MoveNext
        End Function

#Region "IDisposable Support"
        Private disposedValue As Boolean ' To detect redundant calls

        ''' <summary>
        ''' Only records that Dispose was called; nothing is released here.
        ''' </summary>
        Protected Overridable Sub Dispose(disposing As Boolean)
            If Not Me.disposedValue Then
            End If
            Me.disposedValue = True
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
            Dispose(True)
        End Sub
#End Region

    End Class


End Class
