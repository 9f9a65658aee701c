Imports Crono.Sql

''' <summary>
''' One class covers every load statement kind listed here.
''' </summary>
<TipoCreate(InstructionType.LOAD_DELETE,
    InstructionType.LOAD_INSERT_SELECT, InstructionType.LOAD_INSERT_VALUES, InstructionType.LOAD_MERGE, InstructionType.LOAD_REPLACE, InstructionType.LOAD_REPLACE_ALL,
    InstructionType.LOAD_UPDATE, InstructionType.LOAD_UPSERT)>
Public Class Load
    Inherits InstruccionBase

    Public Sub New(file As CronoFile, i As IInstruccion)
        MyBase.New(file, i)
    End Sub

    Public Overrides ReadOnly Property Icon As Common.Images16
        Get
            Return Common.Images16.Databasetable
        End Get
    End Property

    Public ReadOnly Property Tabla As Tabla
        Get
            ' First table whose name matches this load's main identifier; Nothing when none does.
            Return Project.Tablas.Where(Function(t) t.Name.EsIgualA(MainIdentifier)).FirstOrDefault
        End Get
    End Property

    ''' <summary>
    ''' Loads are never reported as repeated, whatever their target.
    ''' </summary>
    Public Overrides Function EstaRepetido() As Boolean
        Return False
    End Function

    Public Overrides Function GetInstructionType() As String
        Return Common.Language.Literals.Load
    End Function
End Class
