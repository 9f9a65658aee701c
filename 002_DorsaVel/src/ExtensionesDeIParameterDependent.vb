' Extends parameter-dependent objects with a way to open the parameter configuration panel,
' returning early when IsNullOrEmpty holds for the used parameters.
Option Strict On
Option Explicit On
Imports ValmeZo
Imports Sydadex.Sql

Public Module ExtensionesDeIParameterDependent

    <Runtime.CompilerServices.Extension()>
    Public Sub RequestParameters(pd As IParameterDependent, usedParameters As IEnumerable(Of Parameter), cat As ICommonCatalog)
        If usedParameters.IsNullOrEmpty Then Exit Sub
        Paneles.PanelConfigurarParametros.ShowIfNeeded(pd, usedParameters, cat)
    End Sub

End Module
