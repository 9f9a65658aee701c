''' <summary>
''' Entidad Tabla
''' </summary>
<TipoCreate(Sql.InstructionType.Strategy)>
Public Class Strategy
    Inherits StatementInfo

    Public Sub New(file As SydadexFile, i As Sql.IStatement)
        MyBase.New(file, i)
    End Sub

    ''' <summary>
    ''' Returns the Strategy text from Common.Language.Literals as this statement's instruction type
    ''' label.
    ''' </summary>
    Public Overrides Function GetInstructionType() As String
        Return Common.Language.Literals.Strategy
    End Function

End Class
