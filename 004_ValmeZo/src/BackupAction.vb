Imports Sydadex.Sql

''' <summary>
''' Copia de seguridad de las bases de datos de un servidor SQLServer
''' </summary>
<SDL("BACKUP")>
<Sql.Category("Sql Server")>
Public Class BackupAction
    Inherits EngineAction

    ''' <summary>
    ''' Conexión donde se hará la copia de seguridad. Si no se especifica ninguna, se intentará conectar
    ''' a partir de los jobdefaults
    ''' </summary>
    Public Property Connection As IDataSource
    ''' <summary>
    ''' Patrón para determinar qué bases de datos se someterán a la copia de seguridad. Por defecto *
    ''' </summary>
    Public Property DatabasePattern As String = "*"
    ''' <summary>
    ''' Cuando se realizan varias copias de seguridad, activar el campo para comprimir el Bak en un archivo comprimido .zip
    ''' </summary>
    Public Property ZipFiles As Boolean = True
    ''' <summary>
    ''' Rotación diaria, semanal y mensual de archivos
    ''' </summary>
    Public Property Rotation As RotationDefinition

    ''' <summary>
    ''' The default path is BakDirectory\machine\instance, keeping only the part of InstanceName
    ''' before the first "#". For example, "SQL01#2" gives "SQL01". This reads ActualConnection,
    ''' so the engine's connection is used when Connection is not set.
    ''' </summary>
    Public Function ActualOutputDirectory(engine As EngineContext) As IO.DirectoryInfo
        If OutDirectory Is Nothing Then
            Dim db = Me(engine).InstanceName.Split("#").First
            Dim originalBase = engine.BakDirectory
            Dim machine As String = Me(engine).MachineName
            Return originalBase.CombineDirectory(machine).CombineDirectory(db)
        Else
            Return OutDirectory
        End If
    End Function

    ''' <summary>
    ''' Devuelve la conexión que se usará
    ''' </summary>
    Default Public ReadOnly Property ActualConnection(engine As EngineContext) As IDataSource
        Get
            ' When no connection is set, the engine's connection is used.
            If Connection IsNot Nothing Then
                Return Connection
            Else
                Return engine.Connection
            End If
        End Get
    End Property

    ''' <summary>
    ''' The engine of the run under way. Without a Connection, the databases are listed through it.
    ''' </summary>
    Private CurrentEngine As EngineContext

    Public Overrides Sub Invoke(engine As EngineContext)
        ' This check runs before anything is logged and before any database is backed up.
        If ActualOutputDirectory(engine) Is Nothing Then Throw New QueryException(Language.Literals.BakDirectoryNotSpecified)
        CurrentEngine = engine
        ' A job makes the sub-actions of its actions before it runs them, when no engine is known
        ' yet. Without a Connection, they are made again now from the engine's connection.
        If Connection Is Nothing Then
            ForgetSubActions()
            SetChilds()
        End If
        Logger.WriteLine(Language.Literals.BackupStartsAtColon & " " & ActualOutputDirectory(engine).FullName)
        Logger.WriteLine(Language.Literals.ServerNameColon & " " & Me(engine).ServerName)
        Logger.WriteLine(Language.Literals.DataBasePatternBetweenParenthesesColon & " " & DatabasePattern)
        Logger.WriteLine(Language.Literals.DatabaseColon & " " & String.Join(", ", Databases))
        ' Rotation may be Nothing. The scheme is then logged empty, and no old backups are
        ' deleted.
        Logger.WriteLine(Language.Literals.RotationSchemeColon & " " & Rotation?.SydadexSerialize.EnUnaLinea)

        For Each action As BackupDatabaseAction In SubActions()
            action.Execute(engine)
        Next
    End Sub

    Friend Function Databases() As IEnumerable(Of String)
        ' The engine's connection is used when Connection is not set. The default pattern "*"
        ' matches every database.
        Return Me(CurrentEngine).Databases().Where(Function(db) db.MatchWildCards(DatabasePattern))
    End Function

    Protected Overrides Function CreateActions() As IEnumerable(Of EngineAction)
        ' Before a run, without a Connection, there is no engine to list the databases from.
        If Connection Is Nothing AndAlso CurrentEngine Is Nothing Then Return {}
        ' ToList fixes the database list at the moment the sub-actions are created.
        Return Databases().Select(Function(db) New BackupDatabaseAction(Me, db)).ToList
    End Function


    ''' <summary>
    ''' Carpeta donde se va a escribir la copia de seguridad. Por defecto, se rellenará
    ''' a partir de <see cref="EngineContext.BakDirectory"/>
    ''' </summary>
    <NoSerialize> Public Property OutDirectory As IO.DirectoryInfo
    Public Overrides Function ToString() As String
        Try
            ' Connection may be Nothing, and falling back keeps ToString from throwing.
            Return String.Format(Language.Literals.ServerBackupParameterBetweenParentheses, Connection.ServerName)
        Catch ex As Exception
            Return MyBase.ToString
        End Try
    End Function

End Class
