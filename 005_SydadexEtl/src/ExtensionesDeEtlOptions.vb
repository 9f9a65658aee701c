' Checks the five optional date column names of IEtlOptions in a fixed order: insert, update,
' delete, start, end. It returns an error ExecutionResult for the first name containing "[" or
' "]".
Imports ValmeZo
Imports Sydadex.Sql

Public Module ExtensionesDeEtlOptions

    ''' <summary>
    ''' Valida que los nombres de columna de IEtlOptions que no esten vacios no contengan corchetes
    ''' </summary>
    <Runtime.CompilerServices.Extension>
    Public Function CheckFields(ByVal options As IEtlOptions) As ExecutionResult
        ' Null or empty names are skipped, so unset columns always pass.
        If options.InsertedDateColumnName.IsNotNullOrEmpty AndAlso options.InsertedDateColumnName.ContainsAny({"[", "]"}) Then
            Return New ExecutionResult(Language.Literals.TheNameOfTheInsertDateColumnIsNotValid, ExecutionResultType.Error)
        End If
        If options.UpdatedDateColumnName.IsNotNullOrEmpty AndAlso options.UpdatedDateColumnName.ContainsAny({"[", "]"}) Then
            ' Only the update-date case also calls Box with the message before returning.
            Box(Language.Literals.TheNameOfTheUpdateDateColumnIsNotValid)
            Return New ExecutionResult(Language.Literals.TheNameOfTheUpdateDateColumnIsNotValid, ExecutionResultType.Error)
        End If
        If options.DeletedDateColumnName.IsNotNullOrEmpty AndAlso options.DeletedDateColumnName.ContainsAny({"[", "]"}) Then
            Return New ExecutionResult(Language.Literals.TheNameOfTheDeleteDateColumnIsNotValid, ExecutionResultType.Error)
        End If
        If options.StartDateColumnName.IsNotNullOrEmpty AndAlso options.StartDateColumnName.ContainsAny({"[", "]"}) Then
            Return New ExecutionResult(Language.Literals.TheNameOfTheStartDateColumnIsNotValid, ExecutionResultType.Error)
        End If
        If options.EndDateColumnName.IsNotNullOrEmpty AndAlso options.EndDateColumnName.ContainsAny({"[", "]"}) Then
            Return New ExecutionResult(Language.Literals.TheNameOfTheEndDateColumnIsNotValid, ExecutionResultType.Error)
        Else
            ' For example, with all five names empty or bracket-free, the result is Correct with
            ' an empty message.
            Return New ExecutionResult(String.Empty, ExecutionResultType.Correct)
        End If
    End Function

End Module
