''' <summary>
''' Wraps a SELECT statement of a project file. Origenes collects the distinct full names of table
''' and ad-hoc table references that Project.Buscar cannot find. It builds that list on the first
''' call and returns the same list afterwards. ContieneReferenciaA tests whether any reference
''' matches a name.
''' </summary>
<TipoCreate(New Sql.InstructionType() {Sql.InstructionType.[Select]})>
Public Class SentenciaSelect
    Inherits SelectStatementInfo

    Public Sub New(file As SydadexFile, create As Sql.IStatement)
        MyBase.New(file, create)
    End Sub

    Private _Origenes As List(Of String)
    Public Shadows Function Origenes() As List(Of String)
        If _Origenes Is Nothing Then
            Dim e = Me.Referencias
            Dim names = e _
                .Where(Function(r) r.Type = Sql.IdentifierType.Table Or r.Type = Sql.IdentifierType.AdHocTable) _
                .Select(Function(r) r.FullName).Distinct
            _Origenes = (From r In names Where Project.Buscar(r) Is Nothing).ToList

        End If
        Return _Origenes
    End Function

    Public Shadows Function ContieneReferenciaA(name As String) As Boolean
        Return Me.Referencias.Any(Function(r) r.EsIgualA(name))
    End Function

    Public Overrides Function GetInstructionType() As String
        Return "Select"
    End Function

End Class
