' Creates one database object only if it is missing, running a CREATE ... IF NOT EXISTS statement
' on the engine's connection and then logging success.
Imports ValmeZo.Language
Imports Sydadex.Sql

Public Class CreateIfNotExistsAction
    Inherits EngineAction

    Private ReadOnly ObjectType As DataBaseObjectTypes
    Private ReadOnly ObjectName As String

    Public Sub New(ByVal objectType As DataBaseObjectTypes, ByVal name As String)
        ObjectName = name
        Me.ObjectType = objectType
    End Sub

    Function Code() As String
        ' The object kind comes from the enum value's description attribute, and the name goes
        ' through EncorchetaSiToca.
        Return $"CREATE {ObjectType.DescriptionAttribute} IF NOT EXISTS {ObjectName.EncorchetaSiToca}"
    End Function

    Public Overrides Sub Invoke(engine As EngineContext)
        Dim conn As IDataSource = engine.Connection
        ' Only a database on SQL Server runs on a copy of the connection without a default
        ' database. Every other case uses the engine's connection as is.
        If Me.ObjectType = DataBaseObjectTypes.Database AndAlso TypeOf engine.Connection Is DatasourceSqlServer Then
            conn = conn.CloneWithoutDefaultDatabase()
        End If

        ExecuteNonQuery(conn, Code, engine)

        Logger.WriteLine(String.Format(Literals.ParameterCorrectlyExecuted, Me.ToString))

    End Sub

    Public Overrides Function ToString() As String
        ' This shorter text is what the log line shows.
        Return $"CREATE {ObjectType.DescriptionAttribute} {ObjectName}"
    End Function

End Class
