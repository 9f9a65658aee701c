' Describes a parsed create-procedure statement and treats procedures in workflow files as
' workflows that call other procedures through Exec statements. Llamadas collects the calls, the
' project resolves them by name, and ProcedimientosEnElWorkflow follows them recursively; its
' result also feeds AllProcedureInstruction. Other members expose the procedure's main flag,
' target tables and load statements.
Imports Crono.Sql

<TipoCreate(InstructionType.CreateProcedure)>
Public Class Procedimiento
    Inherits ProcedureStatementInfo

    Public Shadows ReadOnly Property ProcedureInstruction As ICreateProcedure
        Get
            Return MyBase.Instruccion
        End Get
    End Property

    Public Shadows ReadOnly Property AllProcedureInstruction As List(Of ICreateProcedure)
        Get
            ' Cast throws if any procedure found in the workflow does not hold an
            ' ICreateProcedure.
            Return ProcedimientosEnElWorkflow(0).Select(Function(p) p.Instruccion).Cast(Of ICreateProcedure).ToList
        End Get
    End Property

    Sub New(file As SydadexFile, create As IStatement)
        MyBase.New(file, create)
    End Sub

    Public Overrides ReadOnly Property Icon As Common.Images16
        Get
            If EsWorkflow Then
                Return ValmeZo.Images16.CubesBlue16x16
            Else
                Return ValmeZo.Images16.folder_16x16
            End If
        End Get
    End Property

    Public Shadows ReadOnly Property EsWorkflow As Boolean
        Get
            Return SydadexFile.EsWorkflow
        End Get
    End Property

    Public Shadows ReadOnly Property IsMain As Boolean
        Get
            Return (TypeOf Instruccion Is ICreateProcedure) AndAlso DirectCast(Instruccion, ICreateProcedure).IsMain
        End Get
    End Property

    Public ReadOnly Property CreateProcedureName As String
        Get
            Return TryCast(Instruccion, ICreateProcedure)?.CreateProcedureName
        End Get
    End Property

    Public Overloads Function UsaLaTabla(t As Tabla)
        If TypeOf Instruccion Is ICreateProcedure Then
            ' True when any target table of the procedure matches the table's upper-cased name;
            ' False when the instruction is not a create-procedure.
            Return DirectCast(Instruccion, ICreateProcedure).TargetTables.Any(Function(i As IIdentifier) i.EsIgualA(t.NameInvariant))
        End If
        Return False
    End Function

    ''' <summary>
    ''' Buscar procedures en el workflow, incluye a this y a los llamados por this y sus llamados
    ''' </summary>
    Public Shadows Function ProcedimientosEnElWorkflow(Optional profundidad As Integer = 0) As IEnumerable(Of Procedimiento)
        ' The list starts with this procedure, so it is always first, and Contains drops repeats.
        ' Recursion stops below depth 10, which also ends call cycles: if A calls B and B calls A,
        ' A at depth 0 reaches B at 1, A at 2 and so on until depth 10, and the result is A then
        ' B.
        Dim procedimientos As New List(Of Procedimiento)({Me})

        For Each llamada In Llamadas()
            Dim pLlamado = Project.BuscarProcedimiento(llamada)
            If Not pLlamado Is Nothing And profundidad < 10 Then
                For Each p In pLlamado.ProcedimientosEnElWorkflow(profundidad + 1)
                    If Not procedimientos.Contains(p) Then
                        procedimientos.Add(p)
                    End If
                Next
            End If
        Next

        Return procedimientos
    End Function

    Public ReadOnly Property LoadInstruction As IEtlStatement
        Get
            Return TryCast(Instruccion, IInstruccion)?.GetLoad
        End Get
    End Property

    Public ReadOnly Property IsLoadProcedure As Boolean
        Get
            Return Not IsNothing(LoadInstruction)
        End Get
    End Property

    Public Overrides Function GetInstructionType() As String
        Return Common.Language.Literals.Procedure
    End Function

    Public Shadows Function Loads() As IEnumerable(Of IEtlStatement)
        Return TryCast(Instruccion, ICreateProcedure).Loads.EmptyIfNull
    End Function

    Public Shadows Iterator Function Llamadas() As IEnumerable(Of String)
        ' Only workflow files yield calls, so the workflow of a procedure outside a workflow file
        ' is just itself.
        If EsWorkflow Then
            For Each i In TryCast(Instruccion, IInstruccion).TodasSubinstrucciones
                If i.Type = InstructionType.Exec Then
                    Yield i.MainIdentifier.FullName
                End If
            Next
        End If
    End Function

End Class
