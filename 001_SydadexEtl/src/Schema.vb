' Groups a project's files by schema name. The one-argument constructor reads Name before Name is
' set, so SchemaName is Nothing; that group then collects the files that have no schema.
Imports Sydadex.Sql

Public Class Schema

    Private Property Project As Proyecto
    Public ReadOnly Property Name As String
    Public ReadOnly Property SchemaName As String

    Public Sub New(project As Proyecto)
        Me.Project = project
        Me.SchemaName = Name
        Me.Name = Common.Language.Literals.GeneralBetweenParentheses
    End Sub

    Public Sub New(project As Proyecto, name As String)
        Me.Project = project
        Me.SchemaName = name
        Me.Name = name
    End Sub

    Public ReadOnly Property SydadexFiles As IEnumerable(Of SydadexFile)
        Get
            ' An empty or null SchemaName selects files whose SchemaName is Nothing. Any other
            ' value matches files through EsIgualA.
            If SchemaName.IsNullOrEmpty Then
                Return Me.Project.SydadexFiles.Where(Function(f) f.SchemaName Is Nothing)
            Else
                Return Me.Project.SydadexFiles.Where(Function(f) f.SchemaName.EsIgualA(SchemaName))
            End If
        End Get
    End Property

End Class
