' Builds an EngineContext from a parameter-dependent object's parameters. Also refreshes those
' parameters from another list and reports the ones that were updated.
Imports System.Runtime.CompilerServices
Imports Sydadex.Sql

Public Module ExtensionesDeParameterDependent
    <Extension>
    Public Function EngineContext(pd As IParameterDependent) As EngineContext
        Dim newContext As New EngineContext
        If pd IsNot Nothing Then
            For Each param In pd.Parameters.EmptyIfNull
                newContext.AddVariables(param.Key, param.Value)
            Next
        End If
        Return newContext
    End Function

    <Extension>
    Public Sub UpdateParameters(pd As IParameterDependent, parameters As IEnumerable(Of Parameter))
        pd.Parameters.CopyValuesFrom(parameters)
        ' Values are copied before the notification, so OnParametersUpdated sees the new values;
        ' only parameters whose key equals an incoming key with = are reported.
        pd.OnParametersUpdated(pd.Parameters.Where(Function(param) parameters.Any(Function(p) p.Key = param.Key)))
    End Sub

End Module
