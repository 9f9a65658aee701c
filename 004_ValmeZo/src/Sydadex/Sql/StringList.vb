Namespace Global.Sydadex.Sql

    ''' <summary>
    ''' A list of texts whose Contains, IndexOf and Remove ignore case.
    ''' </summary>
    Public Class StringList
        Inherits List(Of String)

        Public Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' Passing Nothing gives an empty list instead of an exception.
        ''' </summary>
        Public Sub New(items As IEnumerable(Of String))
            MyBase.New(If(items, Enumerable.Empty(Of String)))
        End Sub

        ''' <summary>
        ''' Overloads hides the case-sensitive List methods only when called on a StringList;
        ''' through a List(Of String) reference the base versions run.
        ''' </summary>
        Public Overloads Function Contains(item As String) As Boolean
            Return Me.IndexOf(item) >= 0
        End Function

        Public Overloads Function IndexOf(item As String) As Integer
            ' Gives the first match or -1; a Nothing item matches a Nothing entry.
            Return Me.FindIndex(Function(s) String.Equals(s, item, StringComparison.OrdinalIgnoreCase))
        End Function

        ''' <summary>
        ''' Only the first entry that matches without regard to case is removed.
        ''' </summary>
        Public Overloads Function Remove(item As String) As Boolean
            Dim i = Me.IndexOf(item)
            If i < 0 Then Return False
            Me.RemoveAt(i)
            Return True
        End Function

    End Class

End Namespace
