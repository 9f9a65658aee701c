Imports Crono.Sql

''' <summary>
''' Tags this class with CREATE_FUNCTION; shown with the function icon and the literal type name.
''' </summary>
<TipoCreate(InstructionType.CreateFunction)>
Public Class Funcion
    Inherits FunctionStatementInfo

    Public Sub New(file As SydadexFile, create As IStatement)
        MyBase.New(file, create)
    End Sub

End Class
