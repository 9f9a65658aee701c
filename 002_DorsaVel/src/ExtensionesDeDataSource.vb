' Gives the user a chance to create a named connection that the configuration lacks.
Imports System.Runtime.CompilerServices
Imports ValmeZo
Imports Sydadex.Sql

Public Module ExtensionesDeDataSource

    <Extension> Public Sub CheckNamedDataSourceExists(dataSource As IDataSource)
        If TypeOf dataSource Is DatasourceNamed Then
            Dim ds = dataSource
            ' The user is asked only when no configured connection has this name. On agreement,
            ' the data source panel starts creating one under that name.
            If Config.Common.Connections.Where(Function(cds) cds.Name.Equals(CType(ds, DatasourceNamed).DatasourceName)).FirstOrDefault Is Nothing _
                AndAlso UserInteraction.Question(String.Format(Language.Literals.TheConnectionParameterBetweenQuotesToAccessTheDatabaseDoesNotExistsAskWantCreateItNow, CType(ds, DatasourceNamed).DatasourceName)) Then
                Paneles.PanelDataSource.CrearNuevoNamedDataSource(CType(dataSource, DatasourceNamed).DatasourceName)
            End If
        End If
    End Sub

End Module
