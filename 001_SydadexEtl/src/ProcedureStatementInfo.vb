' Wraps a CreateProcedure statement. When its file is a workflow, it follows the Exec calls inside
' it to gather every procedure it can reach. Llamadas yields the called names,
' ProcedimientosEnElWorkflow resolves each name through the project and recurses, and
' AllProcedureInstruction turns the result into the procedures' instructions.
Imports ValmeZo
Imports Sydadex.Sql
<TipoCreate(InstructionType.CreateProcedure)>
Public Class ProcedureStatementInfo
	Inherits StatementInfo

	Public ReadOnly Property ProcedureInstruction As ICreateProcedure
		Get
			Return CType(Instruccion, ICreateProcedure)
		End Get
	End Property

  Public ReadOnly Property AllProcedureInstruction As List(Of ICreateProcedure)
    Get
      ' Casts every collected instruction to ICreateProcedure, this one's included, so each of
      ' them must implement that interface.
      Return ProcedimientosEnElWorkflow().
        Select(Function(p) p.Instruccion).
        Cast(Of ICreateProcedure).
        ToList
    End Get
  End Property

	Sub New(ByVal [file] As SydadexFile, ByVal create As IStatement)
		MyBase.New([file], create)
	End Sub

	Public Overrides ReadOnly Property Icon As Images16
		Get
			If EsWorkflow Then
				Return Images16.CubesBlue16x16
			Else
				Return Images16.folder_16x16
			End If
		End Get
	End Property

	Public ReadOnly Property EsWorkflow As Boolean
		Get
			Return Me.SydadexFile.EsWorkflow
		End Get
	End Property

	Public ReadOnly Property IsMain As Boolean
		Get
			Return TypeOf Instruccion Is ICreateProcedure AndAlso CType(Instruccion, ICreateProcedure).IsMain
		End Get
	End Property

	Public Function UsaLaTabla(ByVal t As TableStatementInfo)
		' Compares each target table with t's upper-cased name, and gives False when the statement
		' is not a procedure.
		Return If(TypeOf Instruccion Is ICreateProcedure,
				  CType(Instruccion, ICreateProcedure).TargetTables.Any(Function(i) i.EsIgualA(t.NameInvariant)),
				  False)
	End Function

	Public Function ProcedimientosEnElWorkflow(Optional ByVal profundidad As Integer = 0) As IEnumerable(Of ProcedureStatementInfo)
		' Starts with this procedure, so the result is never empty; results from nested calls are
		' appended in call order, skipping any that are already present.
		Dim result As New List(Of ProcedureStatementInfo)({Me})
		For Each proc In Llamadas()
			Dim i = Project.BuscarProcedimiento(proc)
			' The depth cap of 10 ends recursion even when calls form a cycle. For example, with A
			' calling B and B calling A, the search stops once profundidad reaches 10, and
			' Contains drops the repeats.
			If i IsNot Nothing And profundidad < 10 Then
				For Each element In i.ProcedimientosEnElWorkflow(profundidad + 1)
					If Not result.Contains(element) Then
						result.Add(element)
					End If
				Next
			End If
		Next
		Return result
	End Function

	Public Overrides Function GetInstructionType() As String
		Return Language.Literals.Procedure
	End Function



	Public Function Loads() As IEnumerable(Of IEtlStatement)
		Return If(TryCast(Instruccion, ICreateProcedure).Loads, New IEtlStatement() {})
	End Function
	Public Iterator Function Llamadas() As IEnumerable(Of String)
		If Me.EsWorkflow Then
			' Among the sub-instructions from TodasSubinstrucciones, only Exec ones count as
			' calls; when the file is not a workflow, nothing is yielded.
			For Each instructionInWorlow In TodasSubinstrucciones(Instruccion)
				If instructionInWorlow.Type = InstructionType.Exec Then
					Yield instructionInWorlow.MainIdentifier.FullName
				End If
			Next
		End If
	End Function


End Class
