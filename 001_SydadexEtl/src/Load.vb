' Describes a parsed data-loading statement (insert, update, delete, merge, replace or upsert) and
' finds the project table that its main identifier names.
Imports Crono.Sql

<TipoCreate(InstructionType.Delete,
    InstructionType.Insert, InstructionType.LOAD_INSERT_VALUES, InstructionType.Merge, InstructionType.LOAD_REPLACE, InstructionType.LOAD_REPLACE_ALL,
    InstructionType.Update, InstructionType.LOAD_UPSERT)>
Public Class Load
    Inherits LoadStatementInfo

    Public Sub New(file As SydadexFile, i As IStatement)
        MyBase.New(file, i)
    End Sub

    Public Overrides ReadOnly Property Icon As Common.Images16
        Get
            Return Common.Images16.Database
        End Get
    End Property

    Public Shadows ReadOnly Property Tabla As Tabla
        Get
            ' Compares the table name as it stands, not the upper-cased form that Index uses.
            ' Nothing when no table name matches.
            Return Project.Tablas.Where(Function(t) t.Name.EsIgualA(MainIdentifier?.FullName)).FirstOrDefault
        End Get
    End Property

    Public Overrides Function EstaRepetido() As Boolean
        ' A load is never reported as repeated, whatever other loads target the same table.
        Return False
    End Function

    Public Overrides Function GetInstructionType() As String
        Return Common.Language.Literals.Load
    End Function
End Class
