Imports ValmeZo

''' <summary>
''' Entidad Tabla
''' </summary>
<TipoCreate(Sql.InstructionType.CreateView)>
Public Class Vista
    Inherits ViewStatementInfo

    ''' <summary>
    ''' Views share the table base, so catalog references to them are found by schema and name
    ''' like tables.
    ''' </summary>
    Public Sub New(file As SydadexFile, i As Sql.IStatement)
        MyBase.New(file, i)
    End Sub

End Class
