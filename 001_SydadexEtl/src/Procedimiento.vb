Imports Crono.Sql

<TipoCreate(InstructionType.CreateProcedure)>
Public Class Procedimiento
    Inherits ProcedureStatementInfo

    Sub New(file As SydadexFile, create As IStatement)
        MyBase.New(file, create)
    End Sub

    Public ReadOnly Property CreateProcedureName As String
        Get
            Return TryCast(Instruccion, ICreateProcedure)?.CreateProcedureName
        End Get
    End Property

    Public ReadOnly Property LoadInstruction As IEtlStatement
        Get
            Return TryCast(Instruccion, IInstruccion)?.GetLoad
        End Get
    End Property

    Public ReadOnly Property IsLoadProcedure As Boolean
        Get
            ' True when GetLoad finds a load statement.
            Return Not IsNothing(LoadInstruction)
        End Get
    End Property

End Class
