Imports Sydadex.Sql
Imports ValmeZo.Language

''' <summary>
''' Modela la base de datos que recoge el log de operaciones. Es virtual y lo 
''' diseña la infraestructura. En la primera ventana del asistente, elegido
''' SQL Server, podremos borrarla y volver a 0 por si se ha corrompido  o por
''' hacer pruebas en entornos donde no nos importen los datos.
''' </summary>
''' <remarks></remarks>

Public Class LogDatabase
    Inherits Database

    Public Sub New(ds As IDataSource)
        Connection = ds
    End Sub

    <Initialize>
    Public Shared Sub InitializeDatabase(database As Database)
        ' Each initialisation writes one deploy row. IsDataModelUpdated compares against the
        ' newest of these rows.
        Dim EntryDeploy = database.CreateEntity(Of LogDatabaseDeploy)(Nothing)
        EntryDeploy.Date = Now
        ' A fixed date under testing keeps the stored row the same on every run.
        If CurrentDomain.IsTesting Then EntryDeploy.Date = #2010-01-01#
        EntryDeploy.Version = EntryAssembly.AssemblyVersion.ToString
        EntryDeploy.DeployHash = DatabaseType.DeployHash
        EntryDeploy.AcceptChanges()
    End Sub

    Public ReadOnly Property Status As String
        Get
            Dim Conn As IDataSource = Connection
            Dim ConnectionError As String = Conn?.ConnectionError
            ' A connection error is reported before any structure check. The structure check reads
            ' from the database.
            If Not ReferenceEquals(Conn, Nothing) Then
                If Not ConnectionError.IsNullOrEmpty Then Return ConnectionError
                If IsDataModelUpdated Then
                    Return Literals.TheLogDatabaseIsAccessibleAndHasTheCorrectStructure
                Else
                    Return Literals.TheLogDatabaseDoesNotHaveTheExpectedStructure
                End If

            Else
                Return Literals.TheConnectionToTheLogDatabaseHasNotBeenConfigured
            End If
        End Get
    End Property


    Public ReadOnly Property IsDataModelUpdated As Boolean
        Get
            ' Only the deploy row with the latest Date is compared. If no hash is obtained, the
            ' model counts as outdated.
            Dim DeployHash = [Try](Function() GetEntities(Of LogDatabaseDeploy)(Nothing).OrderByDescending(Function(d) d.Date).FirstOrDefault?.DeployHash, CStr(Nothing))
            If DeployHash IsNot Nothing AndAlso DeployHash = DatabaseType.DeployHash Then Return True Else Return False
        End Get
    End Property

    Public Shared ReadOnly Property DatabaseType As DatabaseType
        Get
            Return CType(GetType(LogDatabase), DatabaseType)
        End Get
    End Property

End Class
Public Class LogDatabaseDeploy
    Inherits Entity
    Implements ILogDatabaseDeploy
    ''' <summary>
    ''' Identificador de un despliegue de base de datos del log.
    ''' </summary>
    ''' <remarks></remarks>
    Public Property DeployCode As Integer Implements ILogDatabaseDeploy.DeployCode
    Public Property [Date] As Date Implements ILogDatabaseDeploy.Date
    Public Property Version As String Implements ILogDatabaseDeploy.Version
    Public Property DeployHash As String Implements ILogDatabaseDeploy.DeployHash
End Class
