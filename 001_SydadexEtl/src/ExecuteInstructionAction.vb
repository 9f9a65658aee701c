Imports ValmeZo
Imports ValmeZo.Language
Imports Crono.Sql

Friend Class ExecuteInstructionAction
    Inherits EngineAction

    Public Sub New(i As IInstruccion)
        Me.Instruction = i
    End Sub
    Public Property Instruction As IInstruccion

    Public Overrides Sub Invoke(engine As EngineContext)
        Dim request = New CronoSqlExecutionRequest(Instruction, engine)
        Dim ds = engine.Connection
        ' USE runs on a clone without a default database. engine.Connection is not altered by this
        ' step.
        If Instruction.Type = InstructionType.Use Then
            ds = ds.CloneWithoutDefaultDatabase
        End If
        Me.ExecuteNonQuery(ds, request, engine)
        ' The clone is taken after execution: after a USE it opens the database the USE names,
        ' after a creation the same one again, and it replaces the connection for every later action.
        If Instruction.Type.IsIn({InstructionType.Use, InstructionType.CreateEtlProcess}) Then
            'Nueva conexión para que se conozca el esquema de la base de datos creada
            Dim db = If(Instruction.Type = InstructionType.Use, Instruction.MainIdentifier.Name, engine.Connection.SqlServerDatabaseName)
            engine.Connection = CType(engine.Connection.CloneWithDefaultDatabase(db), IDataSource)
            engine.Connection.TestConnection
        End If
    End Sub

    ''' <summary>
    ''' The name is the procedure's full name first, then the main identifier's name, then "?".
    ''' </summary>
    Public ReadOnly Property Name As String
        Get
            If TypeOf Instruction Is Sql.ICreateProcedure Then
                Return Instruction.Cast(Of Sql.ICreateProcedure).Name.FullName
            End If
            If Instruction.MainIdentifier IsNot Nothing Then Return Instruction.MainIdentifier.Name
            Return "?"
        End Get
    End Property

    Public Overrides Function ToString() As String
        Return Name
    End Function
End Class
