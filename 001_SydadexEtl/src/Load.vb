Imports Crono.Sql

''' <summary>
''' One class covers every load statement kind listed here.
''' </summary>
<TipoCreate(InstructionType.Delete,
    InstructionType.Insert, InstructionType.LOAD_INSERT_VALUES, InstructionType.Merge, InstructionType.LOAD_REPLACE, InstructionType.LOAD_REPLACE_ALL,
    InstructionType.Update, InstructionType.LOAD_UPSERT, InstructionType.TruncateTable, InstructionType.CheckTable, InstructionType.RebuildIndexes)>
Public Class Load
    Inherits LoadStatementInfo

    Public Sub New(file As SydadexFile, i As IStatement)
        MyBase.New(file, i)
    End Sub

End Class
