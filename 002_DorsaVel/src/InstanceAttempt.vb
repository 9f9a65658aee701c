' Records instance attempts, each carrying its parameter strings, in a shared file in the
' temporary directory. A separate lock file makes concurrent processes take turns. A caller first
' calls LockFileAndRead, which claims the lock and loads the list into shared state. It then
' changes AttemptsList and calls SaveAndUnlockFile, which writes the list and releases the lock.
' CreateNewInstanceAttempt runs that sequence for one new entry.
Imports System.Threading
Imports ValmeZo
Imports Crono.Sql

<Sql.SDL("Attempt")>
Public Class InstanceAttempt
#Region "Properties"

    Public Property Parameters As IEnumerable(Of String)

    Private Shared ImLockingFile As Boolean

    Private Shared ReadOnly File As IO.FileInfo = TempDirectory.Combine("CronoAnalysisNewInstancesAttempts.userdata")
    Public Shared ReadOnly LockFile As IO.FileInfo = TempDirectory.Combine("CronoAnalysisNewInstancesAttempts.lock")

    Private Shared AttemptsList As List(Of InstanceAttempt)

#End Region

#Region "Constructor"

    Public Sub New()

    End Sub

    Public Sub New(params As IEnumerable(Of String))
        Parameters = params
    End Sub

#End Region

#Region "Methods"

    Public Shared Sub CreateNewInstanceAttempt(params As IEnumerable(Of String))
        Dim NewAttempt As New InstanceAttempt(params)

        If LockFileAndRead() IsNot Nothing Then
            AttemptsList.Add(New InstanceAttempt(params))
            SaveAndUnlockFile()
        End If
    End Sub

    Public Shared Function LockFileAndRead() As List(Of InstanceAttempt)
        Dim MaxNumberOfTrys As Integer = 20
        Dim trysPerformed As Integer = 0

        While LockAttemptsFile() = False
            Thread.Sleep(50)
            trysPerformed += 1
            ' Gives up after 20 failed tries, about one second of sleeping in total, and returns
            ' Nothing without holding the lock.
            If trysPerformed = MaxNumberOfTrys Then Return Nothing
        End While

        ' Starts from an empty list, so a missing file reads as no attempts.
        AttemptsList = New List(Of InstanceAttempt)

        If File.ExistsNow() Then
            AttemptsList = [Try](Function() File.CronoDeserialize(Of List(Of InstanceAttempt))(), AttemptsList)
        End If

        Return AttemptsList
    End Function

    Private Shared Function LockAttemptsFile() As Boolean
        If LockFile.ExistsNow() = False Then
            Try
                Using LockFile.Open(IO.FileMode.CreateNew)
                End Using
            Catch ex As IO.IOException When LockFile.ExistsNow()
                Return False
            End Try
            ImLockingFile = True
            Return True
        End If

        Return False
    End Function

    Public Shared Sub SaveAndUnlockFile()
        ' Only the process that created the lock writes the file and deletes the lock.
        If ImLockingFile Then
            File.WriteText(AttemptsList.CronoSerialize())
            LockFile.Delete()
            ImLockingFile = False
        End If
    End Sub

#End Region

End Class
