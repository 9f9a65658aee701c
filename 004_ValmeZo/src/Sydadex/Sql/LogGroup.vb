Namespace Global.Sydadex.Sql

    ''' <summary>
    ''' Timed steps (LogTime) added up by category or by name; durations in milliseconds.
    ''' </summary>
    Public Class LogGroup

        Public Sub New(category As String, name As String, items As IEnumerable(Of LogTime))
            Me.Category = category
            Me.Name = name
            Me.Items = items.ToArray()
            Me.Count = Me.Items.Count
            Me.Duration = Me.Items.Sum(Function(i) i.Duration.TotalMilliseconds)
            Me.TotalDuration = Me.Items.Sum(Function(i) i.TotalDuration.TotalMilliseconds)
        End Sub

        Public Property Category As String
        Public Property Name As String
        Public Property Duration As Double
        Public Property TotalDuration As Double
        Public Property Count As Integer
        Public ReadOnly Property Items As IEnumerable(Of LogTime)

        ''' <summary>
        ''' This group's steps added up by name, the longest first.
        ''' </summary>
        Public ReadOnly Property LogNames As IEnumerable(Of LogGroup)
            Get
                Return Items.GroupBy(Function(i) i.Name).
                             Select(Function(g) New LogGroup(Category, g.Key, g)).
                             OrderByDescending(Function(g) g.Duration).ToArray()
            End Get
        End Property

        ''' <summary>
        ''' The steps added up by category, the longest first.
        ''' </summary>
        Public Shared Function GroupByCategory(items As IEnumerable(Of LogTime)) As IEnumerable(Of LogGroup)
            Return items.GroupBy(Function(i) i.Category).
                         Select(Function(g) New LogGroup(g.Key, g.Key, g)).
                         OrderByDescending(Function(g) g.Duration).ToArray()
        End Function

    End Class

End Namespace
