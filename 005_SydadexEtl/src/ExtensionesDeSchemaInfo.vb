' Reads a schema's tables without letting failures escape, and drops those tables through the
' project's execution handler for a given data source.
Imports ValmeZo.Language
Imports ValmeZo.Logging
Imports ValmeZo
Imports Crono.Sql
Imports DorsaVel
Imports Sydadex.Etl.View

Public Module ExtensionesDeSchemaInfo
    <System.Runtime.CompilerServices.Extension()>
    Public Sub DropTables(ByVal schema As SchemaInfo, ByVal p As Proyecto, ByVal ds As IDataSource)
        If ds IsNot Nothing Then
            ' With no data source nothing is dropped; otherwise the handler receives whatever
            ' TryGetTables returns, including Nothing.
            ExtensionesDeProyecto.ExecutionHandler(p, ds).DropTables(schema.TryGetTables)
        End If
    End Sub

    <System.Runtime.CompilerServices.Extension()>
    Public Function TryGetTables(ByVal schema As SchemaInfo) As IEnumerable(Of TableInfo)
        If schema IsNot Nothing Then
            Try
                ' An exception from reading Tables is shown to the user with the schema name and
                ' swallowed, so both a null schema and a failure return Nothing.
                Return schema.Tables
            Catch ex As Exception
                Common.UserInteraction.Box(String.Format(ItWasNotPossibleToObtainTheTableListOfTheSchemaParameter, schema.SchemaName), ex)
            End Try
        End If
        Return Nothing
    End Function

End Module
