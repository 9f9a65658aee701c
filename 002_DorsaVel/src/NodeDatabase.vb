' Builds the tree nodes that show a database's structure: database, schema and table, then four
' fixed folders per table for columns, foreign keys, constraints and indexes, plus a routines
' folder. Each node sets ObtenedorHijos to fetch child items from its info object and
' ConstructorNodos to wrap each item in the next node type. Refreshable nodes override Actualizar
' to call the matching Forget method on their info object before the base refresh. Copy commands
' join names one per line and put them on the clipboard with a confirmation message.
Imports System.Windows.Media
Imports ValmeZo
Imports ValmeZo.Language
Imports Crono.Sql

Public Class NodeDatabase
  Inherits Nodo

  Private ReadOnly DataSource As IDataSource

  Sub New(ds As IDataSource)

    AutoExpandir = True
    DataSource = ds
    Icono = Recursos.BitmapImage("/Resources/img/32x32/data.png")
    Texto = ds.DbName
    ' CopiarCommand is declared below the constructor but is a field initializer, so it already
    ' exists here; VB runs field initializers before the constructor body.
    Comandos = {CopiarCommand, ActualizarCommand}
    ConstructorNodos = Function(o) New NodeDatabaseSchema(o)
    ObtenedorHijos = Function() ds.GetSchemasInfo

  End Sub

  Private ReadOnly CopiarCommand As New Comando(Literals.CopyAllTablesNames,
                                                 Sub() Copiar(), Nothing)
  Private Sub Copiar()

    ' Takes the tables of the whole data source, across all schemas.
    Dim tables = DataSource.GetTablesInfo
    SystemClipboard.Copy(tables.Select(Function(t) t.FullTableName).ToList.JoinLines, Literals.TheNamesOfTheTablesOfThisDatabaseHaveBeenCopiedIntoTheClipboard)

  End Sub

End Class

Public Class NodeDatabaseRoutinesFolder
  Inherits NodoCarpeta

  Sub New(ds As IDataSource)

    Texto = Literals.Procedures
    Comandos = {ActualizarCommand}
    ConstructorNodos = Function(o) New NodeDatabaseRoutine(o)
    ' Routines are requested with Nothing as the argument, and each result becomes a
    ' NodeDatabaseRoutine.
    ObtenedorHijos = Function() ds.GetRoutinesInfo(Nothing)

  End Sub

End Class

Public Class NodeDatabaseRoutine
  Inherits Nodo

  Protected ReadOnly Routine As RoutineInfo

  Sub New(routine As RoutineInfo)

    Me.Routine = routine
    Texto = routine.FullName
    AutoLeerHijos = True
    Dropable = True
    RefreshIcon()
    ToolTip = routine.Declaration

  End Sub

  ''' <summary>
  ''' Picks the icon from IsFunction: functions get the package_return image and other routines get
  ''' the plain package image.
  ''' </summary>
  Public Overridable Sub RefreshIcon()

    If Routine.IsFunction Then
      Icono = Recursos.BitmapImage("/Resources/img/16x16/package_return.png")
    Else
      Icono = Recursos.BitmapImage("/Resources/img/16x16/package.png")
    End If

  End Sub

End Class

''' <summary>
''' Has the same schema children and copy command as NodeDatabase, but appears as a folder labelled
''' Literals.Tables instead of the database name.
''' </summary>
Public Class NodeDatabaseTables
  Inherits NodoCarpeta

  Private ReadOnly DataSource As IDataSource

  Sub New(db As IDataSource)

    AutoExpandir = True
    DataSource = db
    Texto = Literals.Tables
    Comandos = {CopiarCommand, ActualizarCommand}
    ConstructorNodos = Function(o) New NodeDatabaseSchema(o)
    ObtenedorHijos = Function() DataSource.GetSchemasInfo

  End Sub

  Private ReadOnly CopiarCommand As New Comando(Literals.CopyAllTablesNames,
                                                 Sub() Copiar(), Nothing)
  Private Sub Copiar()

    Dim tables = DataSource.GetTablesInfo
    SystemClipboard.Copy(tables.Select(Function(t) t.FullTableName).ToList.JoinLines, Literals.TheNamesOfTheTablesOfThisDatabaseHaveBeenCopiedIntoTheClipboard)

  End Sub

End Class

Public Class NodeDatabaseSchema
  Inherits NodoCarpeta

  Protected ReadOnly Schema As SchemaInfo

  Sub New(esquema As SchemaInfo)

    Schema = esquema
    Texto = esquema.SchemaName
    Comandos = {ActualizarCommand, CopiarCommand}
    ConstructorNodos = Function(o) New NodeDatabaseTable(o)
    ' Select(Function(t) t) is an identity projection, so the children are the schema's tables,
    ' each wrapped in a NodeDatabaseTable.
    ObtenedorHijos = Function() Schema.Tables.Select(Function(t) t)

  End Sub

  Public Overrides Sub Actualizar()

    ' Forgetting comes first so that the base refresh, which re-runs ObtenedorHijos, reads
    ' Schema.Tables after the reset rather than the earlier result.
    Schema.ForgetTablesAndRoutines()
    MyBase.Actualizar()

  End Sub

  Private ReadOnly CopiarCommand As New Comando(Literals.CopyTablesNames,
                                                    Sub() Copiar(), Nothing)
  Private Sub Copiar()

    ' Copies only this schema's tables, unlike the database-level copy.
    Dim tables = Schema.Tables
    SystemClipboard.Copy(tables.Select(Function(t) t.FullTableName).ToList.JoinLines, Literals.TheNamesOfTheTablesOfThisSchemeHaveBeenCopiedIntoTheClipboard)

  End Sub

End Class

Public Class NodeDatabaseTable
  Inherits Nodo

  Public ReadOnly Table As TableInfo

  Sub New(table As TableInfo)

    Me.Table = table
    Texto = table.FullTableName

    ' The children are already nodes: four fixed folders that share this node's TableInfo and are
    ' created anew each time the getter runs.
    ObtenedorHijos = Function() {New NodeDatabaseFieldsFolder(Me.Table),
                                 New NodeDatabaseForeignKeysFolder(Me.Table),
                                 New NodeDatabaseConstraintsFolder(Me.Table),
                                 New NodeDatabaseIndexesFolder(Me.Table)
                                }
    ' An identity constructor is used because ObtenedorHijos already returns nodes.
    ConstructorNodos = Function(n) n
    Dropable = True
    RefreshIcon()

  End Sub

  Public Overrides Sub Actualizar()

    ' ForgetAll runs before the base refresh, so the rebuilt folders read the table after its
    ' reset.
    Table.ForgetAll()
    MyBase.Actualizar()

  End Sub

  Protected Overridable Sub RefreshIcon()

    Icono = If(Table.IsView, Recursos.BitmapImage("/Resources/img/16x16/icon_databaseview.gif"),
                             Recursos.BitmapImage("/Resources/img/16x16/table_sql.png"))

  End Sub

End Class

Public Class NodeDatabaseForeignKeysFolder
  Inherits NodoCarpeta

  Protected ReadOnly Table As TableInfo

  Sub New(table As TableInfo)

    Me.Table = table
    Texto = Literals.ForeignKeys
    Comandos = {ActualizarCommand}
    ObtenedorHijos = Function() Me.Table.GetForeignKeys
    ' Each foreign key node also receives the owning table.
    ConstructorNodos = Function(fk) New NodeForeignKey(fk, table)

  End Sub

  Public Overrides Sub Actualizar()

    Table.ForgetForeignKeys()
    MyBase.Actualizar()

  End Sub

End Class

Public Class NodeDatabaseConstraintsFolder
  Inherits NodoCarpeta

  Protected ReadOnly Table As TableInfo

  Sub New(table As TableInfo)

    Me.Table = table
    Texto = Literals.Restrictions
    Comandos = {ActualizarCommand}
    ObtenedorHijos = Function() Me.Table.GetConstraints()
    ConstructorNodos = Function(index) New NodeDatabaseTableConstraint(index)

  End Sub

  Public Overrides Sub Actualizar()

    Table.ForgetConstraints()
    MyBase.Actualizar()

  End Sub

End Class

Public Class NodeDatabaseTableConstraint
  Inherits Nodo

  Protected ReadOnly Constraint As TableConstraint

  Sub New(constraint As TableConstraint)

    Me.Constraint = constraint
    Texto = constraint.Name
    ToolTip = Me.Constraint.Description
    ' The icon priority is primary key, then foreign key, then any other constraint.
    If Me.Constraint.IsPrimaryKey Then
      Icono = Recursos.BitmapImage("/Resources/img/16x16/icon_databasecolumnpk.png")
    ElseIf Me.Constraint.IsForeignKey Then
      Icono = Recursos.BitmapImage("/Resources/img/16x16/key_db.png")
    Else
      Icono = Recursos.BitmapImage("/Resources/img/16x16/key_db_blue.png")
    End If

  End Sub

End Class

Public Class NodeDatabaseIndexesFolder
  Inherits NodoCarpeta

  Protected ReadOnly Table As TableInfo

  Sub New(table As TableInfo)

    Me.Table = table
    Texto = Literals.Indices
    Comandos = {ActualizarCommand}
    ObtenedorHijos = Function() Me.Table.GetIndexes
    ConstructorNodos = Function(index) New NodeTableIndex(index)

  End Sub

  Public Overrides Sub Actualizar()

    Table.ForgetIndexes()
    MyBase.Actualizar()

  End Sub

End Class

Public Class NodeTableIndex
  Inherits Nodo

  Protected ReadOnly Index As TableIndex
  Protected ReadOnly DescriptionCommand As New Comando(Literals.Properties,
                                                              Sub() Description(), Nothing)

  Sub New(index As TableIndex)

    Me.Index = index
    Me.Texto = index.Name
    ToolTip = Me.Index.Description
    If index.IsPrimary Then
      Icono = Recursos.BitmapImage("/Resources/img/16x16/icon_databasecolumnpk.png")
    Else
      Icono = Recursos.BitmapImage("/Resources/img/16x16/key_db_blue.png")
    End If
    Comandos = {DescriptionCommand}

  End Sub

  ''' <summary>
  ''' Shows the same Description used as the tooltip, in a text panel titled Literals.Index.
  ''' </summary>
  Private Sub Description()

    Paneles.PanelTexto.Show(Literals.Index, Index.Description)

  End Sub

End Class

Public Class NodeDatabaseFieldsFolder
  Inherits NodoCarpeta

  Protected ReadOnly Table As TableInfo

  Sub New(tabla As TableInfo)

    Me.Table = tabla
    Texto = Literals.Columns
    Comandos = {ActualizarCommand, CopiarCommand}
    ConstructorNodos = Function(o) New NodeDbFieldBase(o)
    ObtenedorHijos = Function() Table.Columns

  End Sub

  Public Overrides Sub Actualizar()

    Table.ForgetColumns()
    MyBase.Actualizar()

  End Sub

  Private ReadOnly CopiarCommand As New Comando(Literals.CopyFieldsNames,
                                                Sub() Copiar(), Nothing)
  Private Sub Copiar()

    Dim fields = Table.Columns
    SystemClipboard.Copy(fields.Select(Function(c) c.ColumnName).ToList.JoinLines, Literals.TheNamesOfTheFieldsOfThisTableHaveBeenCopiedIntoTheClipboard)

  End Sub

End Class

Public Class NodeDbFieldBase
  Inherits Nodo

  Protected ReadOnly Column As ColumnInfo

  Sub New(field As ColumnInfo)

    Me.Column = field
    ' A drop inserts the bare column name, while the visible text is the column's Descripcion.
    TextoDrop = field.ColumnName
    Texto = field.Descripcion
    ToolTip = Me.Column.LongDescription

    ' The key marker goes primary key first, then foreign key, then index; a plain column leaves
    ' it Nothing.
    Dim img As ImageSource = Nothing
    If field.IsPk Then
      img = Recursos.BitmapImage("/Resources/img/16x16/icon_databasecolumnpk.png")
    ElseIf field.IsFK Then
      img = Recursos.BitmapImage("/Resources/img/16x16/key_db.png")
    ElseIf field.IsIndex Then
      img = Recursos.BitmapImage("/Resources/img/16x16/key_db_blue.png")
    End If

    Dim imgField As ImageSource = Recursos.BitmapImage("/Resources/img/16x16/db_field.png")
    ' Whenever DataType has text, the generic field image is replaced by the icon for that SQL
    ' data type.
    If Column.DataType.NotIsNullOrEmpty Then
      imgField = ExtensionesDeType.Icon(Common.ExtensionesDeType.ToSqlDbDatatype(Column.DataType))
    End If

    ' Shows two icons side by side: the key marker, which may be Nothing, then the type icon.
    Icons = {img, imgField}

  End Sub

End Class
