' Walks instruction trees. It can pick out a lone ETL statement, flatten instructions depth-first,
' and find the chain of nested instructions that enclose a source line. The line search requires
' the siblings at each level to be ordered by line number.
Imports System.Runtime.CompilerServices
Imports ValmeZo
Imports Crono.Sql

Public Module ExtensionesDeInstruccion

    <Extension>
    Public Function GetLoad(ins As IInstruccion) As IEtlStatement
        If TypeOf (ins) Is IEtlStatement Then
            Return CType(ins, IEtlStatement)
        End If
        Dim lst = ins.SubInstrucciones.ToList
        Dim first = lst.FirstOrDefault
        ' An ETL statement is returned only when it is the single child. With no children, or with
        ' two or more, the result is Nothing, even when the first child is ETL.
        If TypeOf first Is IEtlStatement AndAlso lst.Count = 1 Then
            Return CType(first, IEtlStatement)
        End If
        Return Nothing
    End Function


    <Extension>
    Public Iterator Function AllInstructions(instructions As IEnumerable(Of IInstruccion)) As IEnumerable(Of IInstruccion)
        ' Pre-order: each instruction comes before all of its descendants.
        For Each ins In instructions
            Yield ins
            For Each i In ins.TodasSubinstrucciones
                Yield i
            Next
        Next
    End Function

    <Extension>
    Public Iterator Function TodasSubinstrucciones(i As IInstruccion) As IEnumerable(Of IInstruccion)
        If i Is Nothing Then Exit Function
        For Each subi In i.SubInstrucciones
            Yield subi
            For Each subsubi In subi.TodasSubinstrucciones
                Yield subsubi
            Next
        Next
    End Function

    <Extension>
    Public Iterator Function InstructionHierarchyFromLine(parentInstruction As IInstruccion, lineNumber As Integer) As IEnumerable(Of IInstruccion)

        If parentInstruction Is Nothing Then Exit Function
        ' The parent is yielded first, so the chain runs from outermost to innermost.
        Yield parentInstruction

        Dim subinstructions = parentInstruction.SubInstrucciones.ToList

        For Each i In InstructionHierarchyFromLine(subinstructions, lineNumber)
            Yield i
        Next
    End Function


    <Extension>
    Public Iterator Function InstructionHierarchyFromLine(instructions As IEnumerable(Of IInstruccion), lineNumber As Integer) As IEnumerable(Of IInstruccion)
        If instructions.IsNullOrEmpty Then Exit Function
        Dim instruction = instructions.TakeWhile(Function(ins) ins.Location.LineNumber <= lineNumber).LastOrDefault
        If instruction Is Nothing Then Exit Function
        For Each i In InstructionHierarchyFromLine(instruction, lineNumber)
            Yield i
        Next
    End Function

End Module
