' Builds the routine branch of a database explorer tree for an ETL project. A folder node adds one
' command that drops every routine through the project's execution handler, and its
' ConstructorNodos turns each RoutineInfo into a child node. Each routine node links the database
' object back to the project statement that defines it, so it can be opened, executed when it is a
' procedure, or dropped.
Imports ValmeZo
Imports Sydadex.Sql
Imports DorsaVel

Namespace View
Class NodeEtlDatabaseRoutines
    Inherits NodeDatabaseRoutinesFolder
    Private ReadOnly Project As Proyecto
    Private ReadOnly DataSource As IDataSource
    Private ReadOnly DropRoutinesCommand As Comando

    Public Sub New(p As Proyecto, db As DbInfo, ds As IDataSource)
        MyBase.New(ds)
        Project = p
        DataSource = ds
        DropRoutinesCommand = New Comando(ValmeZo.Language.Literals.DeleteAllMalePlural, Sub() Project.ExecutionHandler(DataSource).DropRoutines())
        ' EmptyIfNull lets the drop-all command be appended even when the base class left Comandos
        ' unset.
        Comandos = Comandos.EmptyIfNull.ConcatOne(DropRoutinesCommand)
        ConstructorNodos = Function(r) New NodeEtlDatabaseRoutine(Project, CType(r, RoutineInfo), DataSource)
    End Sub

End Class
Class NodeEtlDatabaseRoutine
    Inherits NodeDatabaseRoutine

    Private ReadOnly Project As Proyecto
    Private ReadOnly DataSource As IDataSource
    Private ReadOnly OpenFileCommand As Comando
    Private ReadOnly ExecuteCommand As Comando
    Private ReadOnly DropCommand As Comando

    ''' <summary>
    ''' Looks up the routine first by its full name and then by its bare name passed through
    ''' EncorchetaSiToca, with FirstNotNull choosing between them; a Nothing result disables the
    ''' Open command.
    ''' </summary>
    Private ReadOnly Property Instruction As StatementInfo
        Get
            If Routine.IsFunction Then
                Return {Project.BuscarFuncion(Routine.FullName),
                        Project.BuscarFuncion(Routine.RoutineName.EncorchetaSiToca)}.FirstNotNull
            Else
                Return {Project.BuscarProcedimiento(Routine.FullName),
                        Project.BuscarProcedimiento(Routine.RoutineName.EncorchetaSiToca)}.FirstNotNull
            End If
        End Get
    End Property

    Public Sub New(p As Proyecto, routine As RoutineInfo, ds As IDataSource)
        MyBase.New(routine)
        Project = p
        DataSource = ds
        OpenFileCommand = New Comando(ValmeZo.Language.Literals.Open, Sub() Me.AbrirEnEditor(Instruction), Function() Instruction IsNot Nothing)
        ' A procedure runs as a plain EXEC of its full name with no arguments. The can-execute
        ' test keeps this off for functions, which also never get it in their command list below.
        ExecuteCommand = New Comando(ValmeZo.Language.Literals.Execute, Sub() Project.ExecutionHandler(DataSource).ExecuteNonQuery($"EXEC {Routine.FullName}"), Function() Not Routine.IsFunction)
        DropCommand = New Comando(ValmeZo.Language.Literals.Delete, AddressOf DropRoutine) With {.Icono = Recursos.BitmapImage("/Resources/img/32x32/delete2.png")}
        ComandoDobleClick = OpenFileCommand
        If routine.IsFunction Then
            MyBase.Comandos = {OpenFileCommand, DropCommand}
        Else
            MyBase.Comandos = {OpenFileCommand, ExecuteCommand, DropCommand}
        End If
        Dropable = True
    End Sub

    Public Sub DropRoutine()
        Project.ExecutionHandler(DataSource).ExecuteNonQuery(Routine.DropSql)
    End Sub

End Class
End Namespace
