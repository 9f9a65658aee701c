' ETL table node that accepts no drops. Its commands are the default instruction commands for the
' table's project execution options and full name.
Imports Sydadex.Sql
Imports DorsaVel
Imports ValmeZo
Imports Sydadex.Etl.View

Namespace View
    Public Class NodeTableModelEtl
        Inherits NodeTableModel

        Protected ReadOnly Project As Proyecto

        Public Sub New(table As ITableModel, p As Proyecto)
            MyBase.New(table)
            Me.Project = p
            Me.Dropable = False
            Comandos = Me.CreateDefaultInstructionCommands(table.ProjectExecutionOptions(p), table.Identifier.FullName)
        End Sub

    End Class

End Namespace
