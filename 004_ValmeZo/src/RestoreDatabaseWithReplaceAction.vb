' Restores a SQL Server database from a backup file and overwrites the target database. Invoke
' first resolves the backup file. That is either the explicit BakFile, or the newest dated backup
' that RestoreSource finds, unzipped beside the archive when it is a zip. Invoke then builds a
' RESTORE ... WITH REPLACE command whose MOVE clauses put the data and log files at the target
' server's configured locations. It disconnects every session on the target database and then runs
' the command. The logical file names for the MOVE clauses are read from the backup itself with
' RESTORE FILELISTONLY, queried through Target.
Imports System.IO
Imports System.Text
Imports Crono.Sql

<SDL("RESTORE DATABASE WITH REPLACE")>
<Category("Sql Server")>
Public Class RestoreDatabaseWithReplaceAction
    Inherits EngineAction
    Public Property Target As IDataSource
    Public Property Source As RestoreSource
    Public Property SourceDatabaseName As String
    Public Property BakFile As FileInfo

    Public Overrides Sub Invoke(engine As EngineContext)
        Dim bak = GetDatabaseBakFile(engine)
        ' The disconnect and the restore both run on a connection with no default database,
        ' because a session that is using the database being replaced would block the restore.
        Dim targetWithoutDatabase = Target.CloneWithoutDefaultDatabase
        Dim restoreCommand = RestoreCronoSqlCommand(bak)
        Logger.WriteLine(SQL)
        ' This must come before the restore, because RESTORE needs exclusive access to the target
        ' database.
        Execute(New DisconnectEveryoneAction With {.Connection = targetWithoutDatabase, .DatabaseName = Target.DbName}, engine)
        Logger.WriteLine(Language.Literals.RestoringDatabase)
        ExecuteNonQuery(targetWithoutDatabase, CStr(restoreCommand), engine)
        Logger.WriteLine(Language.Literals.DatabaseRestorationHasBeenCompleted)
    End Sub

    Public Function GetDatabaseBakFile(engine As EngineContext) As FileInfo
        ' An explicit BakFile wins, so Source and SourceDatabaseName are only needed when no file
        ' is given.
        If BakFile IsNot Nothing Then Return BakFile
        If Source Is Nothing Then Throw New CronoException(Language.Literals.SourceDirectoryNotSpecified)
        Dim bak = Source.LastBackupFile(Me)
        Dim file As FileInfo
        If bak.IsZip Then
            ' The unzipped copy goes next to the archive and is named after the source database,
            ' e.g. SourceDatabaseName "Sales" gives "Sales (unzipped).bak".
            file = bak.Directory.Combine($"{SourceDatabaseName} (unzipped).bak")
            bak.UnZipTo(file, engine)
        Else
            file = bak
        End If
        Return file
    End Function

    Public Function RestoreCronoSqlCommand(bak As FileInfo) As SqlString
        ' Target must be a DatasourceSqlServer, because CType throws an InvalidCastException for
        ' any other data source.
        Dim client As DatasourceSqlServer = CType(Target, DatasourceSqlServer)
        Dim sb As New StringBuilder()
        ' Single quotes in paths are doubled so the path stays inside the T-SQL string literal,
        ' e.g. C:\O'Neil\x.bak becomes 'C:\O''Neil\x.bak'.
        sb.AppendLine($"RESTORE DATABASE {client.DatabaseName.Encorcheta()} FROM DISK='{EscapeQuotes(bak.FullName)}'")
        sb.AppendLine("WITH")
        sb.AppendLine("REPLACE,".Tabulado())
        ' STATS=10 makes SQL Server report progress at every 10 percent.
        sb.AppendLine("STATS=10,".Tabulado())
        sb.AppendLine($"MOVE '{EscapeQuotes(DataLogicalName(bak))}' TO '{EscapeQuotes(client.DataFileLocation.FullName)}',".Tabulado())
        ' The last MOVE clause uses Append and has no trailing comma, so the command ends cleanly
        ' after the option list.
        sb.Append($"MOVE '{EscapeQuotes(LogLogicalName(bak))}' TO '{EscapeQuotes(client.LogFileLocation.FullName)}'".Tabulado())
        ' The command is wrapped in the same SQL `...` expression form that LogicalName passes to
        ' ExecuteQuery.
        Dim command = $"SQL `{sb.ToString}`"
        Return command
    End Function

    Friend Function DataLogicalName(bak As FileInfo) As String
        Return LogicalName("D", bak)
    End Function

    Friend Function LogLogicalName(bak As FileInfo) As String
        Return LogicalName("L", bak)
    End Function


    ''' <summary>
    ''' Runs RESTORE FILELISTONLY against the backup and takes the LogicalName of the first row
    ''' whose Type column matches: "D" for data, "L" for log. If no row matches, the result is
    ''' Nothing, which EscapeQuotes later turns into an empty name.
    ''' </summary>
    Private Function LogicalName(type As String, bak As FileInfo) As String
        Dim restoreCmd = $"RESTORE FILELISTONLY  FROM DISK='{EscapeQuotes(bak.FullName)}'"
        Dim restoreExpresion = $"SQL `{restoreCmd}`"
        Dim dt = Target.ExecuteQuery(restoreExpresion)
        Dim firstRow = From dr As DataRow In dt.Rows
                       Where CStr(dr("Type")) = type
                       Select dr("LogicalName")
        Return CStr(firstRow.FirstOrDefault)
    End Function

    Private Shared Function EscapeQuotes(value As String) As String
        Return If(value, String.Empty).Replace("'", "''")
    End Function

End Class


<SDL("RESTORE SOURCE")>
Public Class RestoreSource
    Public Property Directory As DirectoryInfo
    Public Property Path As PathString

    Public Sub New()
    End Sub

    Public Sub New(dir As DirectoryInfo)
        Directory = dir
    End Sub

    ' Devuelve el camino del último fichero de backup encontrado
    Public Function LastBackupFile(restore As RestoreDatabaseWithReplaceAction) As FileInfo
        ' Both the source and the source database name are required, because the backup file names
        ' are built from the name.
        If restore.Source Is Nothing Then Throw New CronoException(Language.Literals.SourceDirectoryNotSpecified)
        If restore.SourceDatabaseName Is Nothing Then Throw New CronoException(Language.Literals.NameOfSourceDatabaseNotSpecified)
        Dim file As FileLocation = Nothing
        Dim bakDateOnFileName = Date.Today
        'Puede que no sea el mismo bakDateOnFileName que el último LastWriteTime porque,
        'por ejemplo, ha podido tardar en salir el backup hoy pasada la medianoche de ayer
        'y aparecerá con fecha de mañana
        While file Is Nothing And Date.Today.Subtract(bakDateOnFileName).TotalDays < 366
            file = GetFilename(restore, bakDateOnFileName, "bak")
            If file Is Nothing Then
                file = GetFilename(restore, bakDateOnFileName, "zip")
            End If
            bakDateOnFileName = bakDateOnFileName.AddDays(-1)
        End While
        If file Is Nothing Then Throw New CronoException(String.Format(Language.Literals.NoBackupFoundInIndicatedLocationParameterBetweenParentheses, restore.Source.Directory?.ToString))
        Return file.File
    End Function

    Private Function GetFilename(restore As RestoreDatabaseWithReplaceAction, bakDate As Date, extension As String) As FileLocation
        ' Builds the candidate name with BackupDatabaseAction.GetFilename, from the directory,
        ' database name, date and extension.
        Dim bak = BackupDatabaseAction.GetFilename(Me.Directory, restore.SourceDatabaseName, bakDate, extension)
        If bak.Exists Then
            Return bak.ToFileLocation
        Else
            Return Nothing
        End If
    End Function

End Class
