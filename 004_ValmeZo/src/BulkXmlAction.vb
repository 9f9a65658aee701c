Imports Crono.Sql

''' <summary>
''' Realiza una carga masiva de las tablas contenidas en un archivo XML
''' </summary>
<SDL("BULK XML"), Category("Bulk")> _
Public Class BulkXmlAction

    Inherits EngineAction

    Public Property File As IO.FileInfo
    ''' <summary>
    ''' Opcional. Archivo que contiene los vínculos
    ''' </summary>
    Public Property SchemaFile As IO.FileInfo

    ''' <summary>
    ''' Opcional. Especifica el esquema de destino si es diferente de la ruta de carpeta actual en el target.
    ''' </summary>
    Public Property TargetSchema As String

    ''' <summary>
    ''' Conexión donde cargar los archivos XML. Si es null se usa la conexión que reciba el motor durante su ejecución.
    ''' </summary>
    Public Property Connection As IDataSource

    ''' <summary>
    ''' Default is Drop, unlike the ODBC and SQL Server bulk steps, which default to None.
    ''' </summary>
    Public Property CleanMode As CleanTableMode = CleanTableMode.Drop

    Friend LoadedTables As New List(Of BulkDataTableAction)

    ''' <summary>
    ''' Prefijo que se antepone al nombre de las tablas importadas.
    ''' </summary>
    Public Property TablePrefix As String

    Public Overrides Sub Invoke(engine As EngineContext)

        ' 0. comprobaciones
        If Me.File Is Nothing Then Throw New ArgumentNullException(Language.Literals.XmlFileNotSpecified)
        If Not File.ExistsNow Then Throw New ArgumentNullException(String.Format(Language.Literals.TheFileDoesNotExistsParameterBetweenParentheses, File.FullName))
        ' All three checks run before the file is read, so a bad setting touches nothing on the
        ' target.
        If Me.TargetSchema Is Nothing Then Throw New ArgumentNullException(Language.Literals.TargetSchemaNotSpecified)

        ' 1. Leyendo las tablas de datos y la tabla de vínculos
        Using ds = ExtensionesDeFileInfo.InferDataset(Me.File, SchemaFile)

            Me.Logger.WriteLine(Language.Literals.DatasetRead)

            ' 3. creando el schema
            Me.Connection.CreateSchemaIfNotExist(Me.TargetSchema, engine)

            ' 4. se recorren todas las tablas
            For Each t As DataTable In ds.Tables
                ' insertando los datos
                Dim targetTableName = Me.TablePrefix & " " & t.TableName
                ' The prefix is joined with a space and then trimmed. With no prefix, " Clientes"
                ' becomes "Clientes"; prefix "X" gives "X Clientes", bracketed when needed.
                Dim fullTableName = $"{Me.TargetSchema.EncorchetaSiToca}.{targetTableName.Trim.EncorchetaSiToca}"
                Dim bc = New BulkDataTableAction With {
                          .Data = t,
                          .CleanMode = Me.CleanMode,
                          .TargetTable = fullTableName.ToIdentifier,
                          .Connection = Me.Connection
                        }
                ' Tables load one at a time in dataset order. Only tables whose load returned are
                ' added, so on an exception LoadedTables still lists the earlier ones.
                engine.Execute(bc)
                LoadedTables.Add(bc)
            Next
        End Using 

    End Sub

    Public Overrides Function ToString() As String

        If Me.File Is Nothing Then Return $"BULK XML: {Me.File?.FullName}"

        Return $"BULK XML: {Me.File.FullName} ({Me.File.Mb} Mb.)"

    End Function

End Class
