' Describes a parsed create-database statement from a Sydadex file, showing the database icon and
' reporting its instruction type as "Database".
Imports Crono.Sql

<TipoCreate(InstructionType.CreateDatabase)>
Public Class Database
    Inherits DatabaseStatementInfo
    Public Sub New(file As SydadexFile, create As IStatement)
        MyBase.New(file, create)
    End Sub

    Public Overrides ReadOnly Property Icon As Common.Images16
        Get
            Return ValmeZo.Images16.Database
        End Get
    End Property

    Public Overrides Function GetInstructionType() As String
        Return "Database"
    End Function
End Class
