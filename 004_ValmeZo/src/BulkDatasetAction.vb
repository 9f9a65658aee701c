Imports Crono.Sql

''' <summary>
''' Carga los datos leídos de un archivo en una base de datos. El juego de datos está compuesto por varas tablas que se transfieren al objetivo
''' en el mismo orden con el que fueron creadas.
''' </summary>
''' <strong>Nomenclatura SQL: "BULK DATASET" 'Archivo' INTO 'Base de datos/Esquema, [PREFIX 'nombre prefijo']'</strong>
''' <example>
''' ''' Carga todas las tablas contenidas en el archivo indicado en la base de datos <paramref name="BDORIGEN" /> en el esquema <paramref name="staging"/>. Limpia las tablas previamente.
''' <code>
''' BULK DATASET 'D:\datos_origen.ds' INTO BDORIGEN[staging] CLEAN DROP
''' </code>
''' </example>
''' <example>
''' ''' Carga todas las tablas contenidas en el archivo indicado en la base de datos <paramref name="BDORIGEN" /> en el esquema <paramref name="staging"/>. El nombre de las tablas tendra una parte inicial <paramref name="Q"/> que viene de 'quirofano'. Limpia las tablas previamente.
''' <code>
''' BULK DATASET 'D:\datos_origen.ds' INTO BDORIGEN[staging] CLEAN DROP PREFIX 'Q'  
''' </code>
''' </example>
''' <category>Bulk</category>
<Sql.SDL("BULK DATASET")>
<Sql.CategoryAttribute("Bulk")>
Public Class BulkDatasetAction : Inherits ValmeZo.EngineAction
  ''' <summary>
  ''' Archivo de backup que deseamos cargar.
  ''' </summary>
  ''' <returns></returns>
  Public Property Dataset As IFileLocation

  ''' <summary>
  ''' Esquema de base de datos en el que se van a crear las tablas.
  ''' </summary>
  ''' <returns></returns>
  Public Property TargetSchema As String

  ''' <summary>
  ''' Para cada una de las tablas, es el prefijo con el que cada tabla empezará su nombre.
  ''' </summary>
  ''' <returns></returns>
  Public Property TablePrefix As String

  ''' <summary>
  ''' Conexión de origen o destino
  ''' </summary>
  ''' <returns></returns>
  Public Property Connection As IDataSource

  ''' <summary>
  ''' Limpia las tablas pre-existentes en el destino
  ''' </summary>
  ''' <returns></returns>
  Public Property CleanMode As CleanTableMode = CleanTableMode.Drop

  ''' <summary>
  ''' When Data is already set, the Dataset file is never read, so in-memory tables can be loaded
  ''' without a file.
  ''' </summary>
  Public Property Data As DataSet

  ''' <summary>
  ''' Reads the file only if needed, then loads every table in the order of Data.Tables, one
  ''' BulkDataTableAction each.
  ''' </summary>
  Public Overrides Sub Invoke(engine As EngineContext)
    If Data Is Nothing Then
      ' This only fails when neither Data nor Dataset was given.
      If Dataset Is Nothing Then Throw New ArgumentNullException(Language.Literals.DatasetLocationNotSpecified)
      Data = Dataset.ReadDataset(engine)
      Logger.WriteLine(Language.Literals.DatasetRead)
    End If

    ' TargetSchema is checked after the file has been read, so a missing schema is reported only
    ' after the read.
    If TargetSchema Is Nothing Then Throw New ArgumentNullException(Language.Literals.TargetSchemaNotSpecified)

    Connection.CreateSchemaIfNotExist(TargetSchema, engine)

    For Each tabla As DataTable In Data.Tables
      ' A null TablePrefix counts as empty. The prefix is joined before EncorchetaSiToca, so it
      ' becomes part of a single identifier. For example, TablePrefix "Q" and table "Pacientes"
      ' give "QPacientes".
      Dim nombreTabla As String = (TablePrefix.EmptyIfNull() & tabla.TableName).EncorchetaSiToca

      ' CleanMode and Connection are passed to each table. This action's Drop default replaces
      ' the Truncate default of BulkDataTableAction.
      Dim bulk As New ValmeZo.BulkDataTableAction With {
        .Data = tabla,
        .CleanMode = Me.CleanMode,
        .TargetTable = $"{TargetSchema.EncorchetaSiToca}.{nombreTabla}".ToIdentifier,
        .Connection = Me.Connection
      }
      engine.Execute(bulk)
    Next
  End Sub
End Class
