' Runs a forced self-update when an emergency stop file is present. Check creates a log, runs
' ForceUpdate as a labelled session step, records any exception, and sends the log with runtime
' details. ForceUpdate downloads and unzips a newer release only when the installer root exists
' and the running build is the newest one installed. WriteLog also copies short single-line
' messages into the session information.
Imports Sydadex.Sql

Public MustInherit Class EmergencyStop
    Implements Sydadex.Sql.IStatic

    Private Shared EmergencyLog As VerySimpleLog

    Public Shared Sub Check()
        If Files.EmergencyStop.Exists Then
            EmergencyLog = New VerySimpleLog
            WriteLog(String.Format("Se ha encontrado: {0}", Files.EmergencyStop.FullName).NoTranslate)
            ' Exceptions from the update are logged and not rethrown, so Check itself returns
            ' normally.
            Try
                Sql.SessionInformation.Add("Emergency Stop",
                                           Sub()
                                               ForceUpdate()
                                           End Sub)
            Catch ex As Exception
                WriteLog("")
                WriteLog("EXCEPTION".Underlined)
                WriteLog(ex.FullMessage)
            Finally
                WriteLog("")
                WriteLog("INFO".Underlined)
                WriteLog(RuntimeInfo)
                EmergencyLog.Send("Emergency Stop")
            End Try
        End If
    End Sub

    Public Shared Sub ForceUpdate()
        EmergencyStop.WriteLog("Se inicia la actualización forzosa.")
        Dim lastRelease = AutomaticUpdates.TryGetLastReleaseItem(Nothing)
        If lastRelease Is Nothing Then
            EmergencyStop.WriteLog("No se ha encontrado la actualización.")
        Else
            EmergencyStop.WriteLog(String.Format("Se ha encontrado una actualización ({0}).", lastRelease.Version).NoTranslate)
            If SydadexDirectories.SquirrelRoot Is Nothing Then
                EmergencyStop.WriteLog("No se ha encontrado SquirrelRoot.")
            ElseIf Not EntryAssembly.IsLastVersionInstalled Then
                EmergencyStop.WriteLog("No se está ejecutando la versión instalada más reciente.")
            ElseIf lastRelease.Version.TryToVersion.IsGreaterThan(EntryAssembly.CurrentVersion) Then
                EmergencyStop.WriteLog("Se inicia la descarga y descomprensión de la actualización.")
                Dim nuget = AutomaticUpdates.DownloadNugetToTempDirectory(lastRelease, Nothing)
                EmergencyStop.WriteLog(String.Format("Se ha descargado '{0}'", nuget?.FullName).NoTranslate)
                Dim di = AutomaticUpdates.UnzipNuget(nuget, lastRelease, Nothing)
                EmergencyStop.WriteLog(String.Format("Se de descomprimido en '{0}'", di.FullName).NoTranslate)
            Else
                EmergencyStop.WriteLog("La actualización encontrada es anterior o igual a la actual.")
            End If
        End If
        EmergencyStop.WriteLog("Ha finalizado la actualización forzosa.")
    End Sub

    Private Shared ReadOnly Property RuntimeInfo As String
        Get
            ' A failure while gathering runtime info becomes stack-trace text, so the Finally
            ' block in Check does not throw here before the log is sent.
            Try
                Return ValmeZo.RuntimeInfo.Info
            Catch ex As Exception
                Return ex.FullStackTrace
            End Try
        End Get
    End Property

    Private Shared Sub WriteLog(text As String)
        ' EmergencyLog is set only by Check, so a direct call to ForceUpdate sends messages to the
        ' session information alone.
        EmergencyLog?.WriteLog(text)
        ' Blank separators and multi-line text, such as exception details, stay out of the session
        ' information.
        If Not text.IsNullOrEmpty AndAlso text.Lineas.Count = 1 Then
            SessionInformation.Add(text)
        End If
    End Sub

    Protected Sub New()
    End Sub
End Class
