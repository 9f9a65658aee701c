Imports System.Threading

Namespace Global.Sydadex.Sql

    ''' <summary>
    ''' The log of what the program did since it started (start sequence, catalogs read, updates
    ''' checked...), shown in the session information panel.
    ''' </summary>
    Public MustInherit Class SessionInformation
        Implements IStatic

        Private Shared ReadOnly Items As New List(Of SessionInformationItem)
        Private Shared ReadOnly Running As New AsyncLocal(Of SessionInformationItem)
        Private Shared LastNow As Long

        ''' <summary>
        ''' The current time, always later than the value it gave before, so that entries logged
        ''' one after another keep their order.
        ''' </summary>
        Public Shared ReadOnly Property UniqueNow As Date
            Get
                Dim now = Date.Now.Ticks
                Dim last As Long
                Do
                    last = Interlocked.Read(LastNow)
                    If now <= last Then now = last + 1
                Loop While Interlocked.CompareExchange(LastNow, now, last) <> last
                Return New Date(now, DateTimeKind.Local)
            End Get
        End Property

        ''' <summary>
        ''' Logs a message at this moment.
        ''' </summary>
        Public Shared Function Add(description As String) As SessionInformationItem
            Return Add(UniqueNow, description)
        End Function

        ''' <summary>
        ''' Logs something that happened at the given time.
        ''' </summary>
        Public Shared Function Add(startTime As Date, description As String) As SessionInformationItem
            Dim item As New SessionInformationItem(startTime, description) With {.Parent = Running.Value}
            SyncLock Items
                Items.Add(item)
            End SyncLock
            Return item
        End Function

        ''' <summary>
        ''' Runs the action and logs it with its duration; what the action logs becomes its child.
        ''' An exception of the action is logged and thrown again.
        ''' </summary>
        Public Shared Function Add(description As String, action As Action) As SessionInformationItem
            Dim item = Add(UniqueNow, description)
            Dim previous = Running.Value
            Running.Value = item
            Try
                action()
            Catch ex As Exception
                Add($"{description}: {ex.Message}")
                Throw
            Finally
                item.EndTime = Date.Now
                Running.Value = previous
            End Try
            Return item
        End Function

        ''' <summary>
        ''' A copy of every item, in the order they were logged.
        ''' </summary>
        Public Shared ReadOnly Property AllItems As IEnumerable(Of SessionInformationItem)
            Get
                SyncLock Items
                    Return Items.ToArray()
                End SyncLock
            End Get
        End Property

        ''' <summary>
        ''' The items without parent.
        ''' </summary>
        Public Shared ReadOnly Property RootItems As IEnumerable(Of SessionInformationItem)
            Get
                Return AllItems.Where(Function(i) i.Parent Is Nothing).ToArray()
            End Get
        End Property

        Public Shared Sub Clear()
            SyncLock Items
                Items.Clear()
            End SyncLock
        End Sub

    End Class

End Namespace
