Imports System.IO

Namespace Global.Sydadex.Sql

    ''' <summary>
    ''' Follows a download or unzip: Report gives the share done (Percentage, 0 to 1) and calls the
    ''' handler; WriteLog also appends to LogFile when there is one. Setting UserCancelled stops the
    ''' work at its next Report.
    ''' </summary>
    Public Class DownloadProgress
        Inherits SimpleLog

        Private ReadOnly Handler As Action(Of DownloadProgress)

        Public Sub New()
        End Sub

        Public Sub New(handler As Action(Of DownloadProgress))
            Me.Handler = handler
        End Sub

        Public Property LogFile As FileInfo
        Public Property UserCancelled As Boolean
        Public ReadOnly Property Done As Long
        Public ReadOnly Property Total As Long

        ''' <summary>
        ''' The share done, from 0 to 1 (0 while the total is unknown).
        ''' </summary>
        Public ReadOnly Property Percentage As Double
            Get
                Return If(Total > 0, Math.Min(1.0, Done / Total), 0.0)
            End Get
        End Property

        ''' <summary>
        ''' Records how much is done of the total and tells the handler; throws
        ''' UserCancelledException when the user asked to stop.
        ''' </summary>
        Public Sub Report(done As Long, total As Long)
            Me._Done = done
            Me._Total = total
            Handler?.Invoke(Me)
            If UserCancelled Then Throw New Global.ValmeZo.UserCancelledException
        End Sub

        Public Overrides Sub WriteLog(text As String)
            MyBase.WriteLog(text)
            If LogFile Is Nothing Then Return
            SyncLock Me
                LogFile.Directory.Create()
                File.AppendAllText(LogFile.FullName, $"{Date.Now:yyyy-MM-dd HH:mm:ss} {text}{Environment.NewLine}")
            End SyncLock
        End Sub

    End Class

End Namespace
