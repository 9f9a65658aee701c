' Describes a parsed create-function statement of a Sydadex file, using the function icon and the
' localized function literal as its instruction type.
Imports Crono.Sql

<TipoCreate(InstructionType.CreateFunction)>
Public Class Funcion
    Inherits FunctionStatementInfo

    Public Overrides ReadOnly Property Icon As Common.Images16
        Get
            Return Common.Images16.function_16x16
        End Get
    End Property

    Public Sub New(file As SydadexFile, create As IStatement)
        MyBase.New(file, create)
    End Sub

    Public Overrides Function GetInstructionType() As String
        Return Common.Language.Literals._Function
    End Function
End Class
