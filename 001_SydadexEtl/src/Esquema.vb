' Describes a parsed schema statement of a Sydadex file, with the schema icon and the localized
' scheme literal as its instruction type.
Imports Crono.Sql

<TipoCreate(InstructionType.Schemas)>
Public Class Esquema
    Inherits StatementInfo
    Public Sub New(file As SydadexFile, create As IStatement)
        MyBase.New(file, create)
    End Sub

    Public Overrides ReadOnly Property Icon As Common.Images16
        Get
            Return ValmeZo.Images16.Schema
        End Get
    End Property

    Public Overrides Function GetInstructionType() As String
        Return Common.Language.Literals.Scheme
    End Function
End Class
