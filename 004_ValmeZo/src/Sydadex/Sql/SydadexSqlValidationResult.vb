Imports ValmeZo
Namespace Global.Sydadex.Sql
    ''' <summary>Outcome of CheckIsValidSydadexSql: correct, or the error found.</summary>
    Public Class SydadexSqlValidationResult
        Inherits ExecutionResult

        ''' <summary>
        ''' An empty message with Correct makes the result valid.
        ''' </summary>
        Public Sub New()
            MyBase.New(String.Empty, ExecutionResultType.Correct)
        End Sub

        Public Sub New(ex As Exception)
            MyBase.New(ex.Message, ex)
            ' ResultType is set to Error after the base constructor runs, so IsValid is False for
            ' any result built from an exception.
            ResultType = ExecutionResultType.Error
        End Sub

        ''' <summary>
        ''' Only Correct counts as valid.
        ''' </summary>
        Public ReadOnly Property IsValid As Boolean
            Get
                Return ResultType = ExecutionResultType.Correct
            End Get
        End Property
    End Class
End Namespace
