' Builds UI commands for a join. One shows the stored verification result and is enabled only
' while the join has an error. The other runs a check, which only informs the user when a foreign
' key already enforces integrity or the join is flagged to skip. Otherwise it asks for
' confirmation before calling join.Verify.
Option Strict On
Option Explicit On
Imports ValmeZo
Imports Sydadex.Sql


Public Module ExtensionesDeJoinBase

    <Runtime.CompilerServices.Extension()>
    Public Function NewShowVerificationErrorsCommand(join As JoinBase) As Comando
        Return New Comando(Language.Literals.ShowVerificationErrors,
                           Sub() Box(join.VerificationResult),
                           Function() join.TieneError)
    End Function

    <Runtime.CompilerServices.Extension()>
    Public Function NewVerifyCommand(join As JoinBase) As Comando
        Return New Comando(Language.Literals.CheckJoin, Sub() Verify(join), Nothing)
    End Function

    Private Sub Verify(join As JoinBase)
        If join.IsReferencialIntegrityVerifiedByFK Then
            Box(Language.Literals.ThisJoinHasReferentialIntegrityInDatabase)
        ElseIf join.AvoidVerification Then
            Box(Language.Literals.ThisJoinIsMarkedToNotCheck)
        ElseIf Question(String.Format(
                        Language.Literals.AskWantToCheckThisJoinLastVerificationDataColonParameterLastVerificationTimeColonParameterSeconds,
                        join.VerificationResult?.Date.ToLocalDateTimeString,
                        join.VerificationResult?.Duration?.Round(2))) Then
            join.Verify()
        End If
    End Sub

End Module
