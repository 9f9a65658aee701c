' Backs up one database to a dated .bak file in the owning BackupAction's output folder,
' optionally zips it, and then deletes old backups by that action's rotation. Invoke runs Backup,
' then the zip step, then Purgue, in that order. GetFilename builds every name, so the files that
' Purgue and ExistingBackups look for carry the same names the backup wrote. ZipFiles, Rotation,
' the connection and the folder are all read from the parent BackupAction each time they are
' needed.
Imports Sydadex.Sql

Public Class BackupDatabaseAction
    Inherits EngineAction

    Private ReadOnly DatabaseName As String

    Private ReadOnly BackupAction As BackupAction

    Public Sub New(backup As BackupAction, db As String)
        Me.BackupAction = backup
        Me.DatabaseName = db
    End Sub

    Public Overrides Sub Invoke(engine As EngineContext)
        ' One timestamp serves both the .bak and the .zip name, so both carry the same day. Only
        ' the day is in the name, so a second run on the same day reuses the same files.
        Dim d = DateTime.Now
        Dim outputFile = GetBakFilename(d, engine)
        Backup(outputFile, engine)
        If BackupAction.ZipFiles Then
            Dim oldBakFile = outputFile
            outputFile = GetZipFilename(d, engine)
            ' An earlier zip from the same day is removed before zipping. The .bak is deleted only
            ' after ZipTo returns.
            outputFile.DeleteIfExists
            oldBakFile.ZipTo(outputFile, engine)
            oldBakFile.Delete
            Logger.WriteLine(String.Format(Language.Literals.TheBackupHasBeenCompressedColonParameter, outputFile.Name))
        End If
        ' Purging runs after today's file exists, so that file is counted among the existing
        ' backups and takes one of the Daily places.
        Purgue(engine)
    End Sub

    Public Sub Backup(output As IO.FileInfo, engine As EngineContext)
        output.Directory.CreateIfNotExists
        ' Single quotes in the path are doubled to stay valid inside the T-SQL string literal.
        ' INIT overwrites any backup sets already in the file.
        Dim sql As String = $"BACKUP DATABASE {DatabaseName.EncorchetaSiToca} TO DISK='{output.FullName.Replace("'", "''")}' WITH INIT,CHECKSUM"
        sql = $"SQL `{sql}`"
        ' BackupAction(engine) is the default ActualConnection property, so it uses the parent's
        ' Connection or else the engine's.
        BackupAction(engine).ExecuteNonQuery(sql, engine)
        Me.Logger.WriteLine(String.Format(Language.Literals.TheBackUpHasBeenCreatedColonParameter, output.Name))
    End Sub


    Public Sub Purgue(jobengine As EngineContext)
        If BackupAction.Rotation Is Nothing Then
            Me.Logger?.WriteLine(Language.Literals.RotationSchemeNotDefined)
            Exit Sub
        End If
        ' The loop below calls DatesToPurgue again, which probes the folder a second time.
        If DatesToPurgue(jobengine).Count = 0 Then
            Me.Logger?.WriteLine(Language.Literals.ThereAreNoOldBackupsPendingToDelete)
            Exit Sub
        End If
        For Each d In DatesToPurgue(jobengine)
            ' The extension follows the current ZipFiles setting, so only files in the current
            ' format are deleted.
            Dim file = GetFilename(d, jobengine)
            file.DeleteIfExists
            Me.Logger?.WriteLine(String.Format(Language.Literals.OldBackupDeletedColonParameter, file.Name))
        Next
    End Sub

    Public Function DatesToPurgue(engine As EngineContext) As IEnumerable(Of Date)
        If BackupAction.Rotation Is Nothing Then
            Return {}
        Else
            Return BackupAction.Rotation.GetDatesToPurge(ExistingBackups(engine))
        End If
    End Function


    Public Function GetFilename(d As DateTime, extension As String, engine As EngineContext) As IO.FileInfo
        Return GetFilename(BackupAction.ActualOutputDirectory(engine), DatabaseName, d, extension)
    End Function


    Public Shared Function GetFilename(dir As IO.DirectoryInfo, db As String, d As DateTime, extension As String) As IO.FileInfo
        ' Gives "<db> <date>.<ext>". ToValidFilename is applied to the database name, and the date
        ' part comes from ToYYYYMMDD.
        Return dir.Combine($"{db.ToValidFilename} {d.ToYYYYMMDD}.{extension}")
    End Function


    Public Function GetBakFilename(d As Date, engine As EngineContext) As IO.FileInfo
        Return GetFilename(d, "bak", engine)
    End Function

    Public Function GetZipFilename(d As Date, engine As EngineContext) As IO.FileInfo
        Return GetFilename(d, "zip", engine)
    End Function

    Public Function GetFilename(d As Date, engine As EngineContext) As IO.FileInfo
        If BackupAction.ZipFiles Then
            Return GetZipFilename(d, engine)
        Else
            Return GetBakFilename(d, engine)
        End If
    End Function

    Public Overloads Function ExistingBackups(engine As EngineContext) As IEnumerable(Of Date)


        ' Checks the days from today back to today minus 999, newest first, for a file with the
        ' current extension. A backup dated 1000 or more days ago is never found, so it is never
        ' purged.
        Return Enumerable.Range(0, 1000) _
                        .Select(Function(i) Date.Today.AddDays(-i)) _
                        .ToList _
                        .Where(Function(d) GetFilename(d, engine).Exists) _
                        .Select(Function(d) d)
    End Function
    Public Overrides Function ToString() As String
        Return String.Format(Language.Literals.DatabaseParameter, DatabaseName)
    End Function

End Class
