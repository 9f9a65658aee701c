Imports System.Runtime.CompilerServices

Namespace Global.Sydadex.Sql

    Public Module ExtensionesDeSydadexViewName

        ''' <summary>
        ''' Nombre completo de la vista: dbo_migration_subsystem_size da [dbo].[migration_subsystem_size].
        ''' </summary>
        <Extension>
        Public Function ViewName(view As SydadexViewName) As String
            Dim parts = view.ToString().Split({"_"c}, 2)
            Return $"[{parts(0)}].[{parts(1)}]"
        End Function

    End Module

End Namespace
