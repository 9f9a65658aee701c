Imports Crono.Sql

<TipoCreate(InstructionType.CREATE_INDEX)>
Public Class Index
    Inherits InstruccionBase
    Public Sub New(file As CronoFile, i As IInstruccion)
        MyBase.New(file, i)
        ' The implicit conversion requires the statement to implement IIndex.
        Index = i
    End Sub

    Public Property Index As IIndex

    ''' <summary>
    ''' First table whose uppercase name matches the indexed table's full name; Nothing when none
    ''' does.
    ''' </summary>
    Public ReadOnly Property Tabla As Tabla
        Get
            Return Project.Tablas.Where(Function(t) t.NameInvariant.EsIgualA(Index.TableName.FullName)).FirstOrDefault
        End Get
    End Property

    Public Overrides Function GetInstructionType() As String
        Return Common.Language.Literals.Index
    End Function
End Class
