Imports System.Threading

Namespace Global.Sydadex.Sql

    ''' <summary>
    ''' A timed step (LogTime.Log). Steps timed inside another one are its children: TotalDuration
    ''' is the step's whole time and Duration the part not spent in its children.
    ''' </summary>
    Public Class LogTime

        Private Shared ReadOnly Items As New List(Of LogTime)
        Private Shared ReadOnly Running As New AsyncLocal(Of LogTime)
        Private ChildrenTime As TimeSpan

        Private Sub New(name As String, parent As LogTime)
            Me.Name = name
            Me.Parent = parent
            Me.StartTime = SessionInformation.UniqueNow
        End Sub

        Public ReadOnly Property Name As String
        Public ReadOnly Property Parent As LogTime
        Public ReadOnly Property StartTime As Date
        Public ReadOnly Property TotalDuration As TimeSpan

        ''' <summary>
        ''' The text before the first " (": "InitializeSheet (Sales)" is of category "InitializeSheet".
        ''' </summary>
        Public ReadOnly Property Category As String
            Get
                Dim i = Name.IndexOf(" (", StringComparison.Ordinal)
                Return If(i > 0, Name.Substring(0, i), Name)
            End Get
        End Property

        Public ReadOnly Property Duration As TimeSpan
            Get
                Return TotalDuration - ChildrenTime
            End Get
        End Property

        ''' <summary>
        ''' Runs the action and records how long it took under the name.
        ''' </summary>
        Public Shared Sub Log(name As String, action As Action)
            Dim item As New LogTime(If(name, String.Empty), Running.Value)
            Running.Value = item
            Dim watch = Diagnostics.Stopwatch.StartNew()
            Try
                action()
            Finally
                watch.Stop()
                item._TotalDuration = watch.Elapsed
                Running.Value = item.Parent
                If item.Parent IsNot Nothing Then
                    SyncLock item.Parent
                        item.Parent.ChildrenTime += watch.Elapsed
                    End SyncLock
                End If
                SyncLock Items
                    Items.Add(item)
                End SyncLock
            End Try
        End Sub

        ''' <summary>
        ''' The steps that started between the two moments.
        ''' </summary>
        Public Shared Function Between(fromTime As Date, toTime As Date) As IEnumerable(Of LogTime)
            SyncLock Items
                Return Items.Where(Function(i) i.StartTime >= fromTime AndAlso i.StartTime <= toTime).ToArray()
            End SyncLock
        End Function

        Public Overrides Function ToString() As String
            Return $"{Name} ({TotalDuration.TotalMilliseconds:N0} ms)"
        End Function

    End Class

End Namespace
