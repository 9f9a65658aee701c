Imports System
Imports System.Threading.Tasks
Imports Sydadex.Sql

Public Module ExtensionesDeSystemAction

    ''' <summary>
    ''' Invokes the provided action muliple times until it completes without errors.
    ''' </summary>
    <System.Runtime.CompilerServices.Extension()>
    Public Sub TryInvokeManyTimes(action As Action, Optional tries As Integer = 1, Optional msDelay As Integer = 1000)
        Try
            action.Invoke
        Catch ex As Exception
            ' Tries counts all attempts, so three tries with 1000 ms give at most three calls and
            ' two one-second pauses. The last failure is wrapped with its cause.
            If tries = 1 Then Throw New SydadexException(Language.Literals.CouldNotExecuteActionCorrectlyMaxIterationCount, ex, False)
            msDelay.MiliseconsToTimeSpan.Sleep
            TryInvokeManyTimes(action, tries - 1, msDelay)
        End Try
    End Sub

    ''' <summary>
    ''' Waits until the provided function returns true
    ''' </summary>
    ''' <param name="predicate">A function that returns boolean that will be evaluated.</param>
    <System.Runtime.CompilerServices.Extension()>
    Public Sub WaitUntilTrue(ByVal predicate As Func(Of Boolean))
        While Not predicate.Invoke
            ' There is no timeout, and the calling thread stays blocked, checking every 100 ms.
            System.Threading.Thread.Sleep(100)
        End While
    End Sub

    ''' <summary>
    ''' Surrounds the action with a try catch to be executed without affecting the caller execution
    ''' </summary>
    ''' <param name="action">The action to be called.</param>
    <System.Runtime.CompilerServices.Extension()>
    Public Function SurroundWithTry(ByVal action As Action) As Action
        Return CType(Sub()
                            Try
                                action.Invoke
                            Catch ex As Exception
                                ' The exception is not rethrown, so the caller always continues.
                                ex.ExcepcionSilenciosa
                            End Try
                        End Sub, Action)
    End Function

    ''' <summary>
    ''' Runs the action in a background thread and continues the flow immediatly
    ''' </summary>
    ''' <param name="action">The action to be called.</param>
    <System.Runtime.CompilerServices.Extension()>
    Public Async Sub RunInBackground(ByVal action As Action)
        ' Async Sub returns at this Await, so callers cannot wait for or observe completion.
        Await Task.Run(action)
    End Sub

End Module
