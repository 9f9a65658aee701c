' Runs the child procedures of a parent procedure statement, starting from a given one, as an
' interactive action of the parent's project; a null parent does nothing.
Imports Sydadex.Etl.View

Module ExtensionesDeProcedimiento
    <System.Runtime.CompilerServices.Extension()>
    Public Sub ExecuteChildrenProceduresFrom(ByVal parent As ProcedureStatementInfo, ByVal from As ProcedureStatementInfo)
        Dim Origen As New ExecuteChildrenProceduresAction(parent, from)
        If parent IsNot Nothing Then
            parent.Project.ExecuteInteractive(Origen)
        End If
    End Sub
End Module
