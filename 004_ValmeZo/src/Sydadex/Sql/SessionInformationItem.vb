Namespace Global.Sydadex.Sql

    ''' <summary>
    ''' One step of the session log: what was done, when, on which thread and for how long. An item
    ''' added while another one's action runs on the same thread is its child.
    ''' </summary>
    Public Class SessionInformationItem

        Public Sub New(startTime As Date, description As String)
            Me.StartTime = startTime
            Me.Description = description
            Me.ThreadId = Threading.Thread.CurrentThread.ManagedThreadId
        End Sub

        Public ReadOnly Property StartTime As Date
        Public Property EndTime As Date?
        Public ReadOnly Property Description As String
        Public ReadOnly Property ThreadId As Integer
        Public Property Parent As SessionInformationItem

        ''' <summary>
        ''' The timings logged (LogTime.Log) while this item's action ran, grouped by category.
        ''' </summary>
        Public ReadOnly Property LogCategories As IEnumerable(Of LogGroup)
            Get
                Return LogGroup.GroupByCategory(LogTime.Between(StartTime, If(EndTime, Date.Now)))
            End Get
        End Property

        ''' <summary>
        ''' Zero for a root item, one more for each ancestor.
        ''' </summary>
        Public ReadOnly Property Level As Integer
            Get
                Dim n = 0
                Dim p = Me.Parent
                While p IsNot Nothing AndAlso n < 1000
                    n += 1
                    p = p.Parent
                End While
                Return n
            End Get
        End Property

        ''' <summary>
        ''' From start to end; zero while the item has no end.
        ''' </summary>
        Public ReadOnly Property Duration As TimeSpan
            Get
                Return If(EndTime.HasValue, EndTime.Value - StartTime, TimeSpan.Zero)
            End Get
        End Property

        ''' <summary>
        ''' Ends the item now (an item already ended keeps its end).
        ''' </summary>
        Public Sub [Stop]()
            If Not EndTime.HasValue Then EndTime = Date.Now
        End Sub

        Public Overrides Function ToString() As String
            Return Description
        End Function

    End Class

End Namespace
