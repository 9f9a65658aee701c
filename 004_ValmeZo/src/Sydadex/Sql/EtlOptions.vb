Namespace Global.Sydadex.Sql
    ''' <summary>
    ''' A load reads these settings through IEtlOptions. EtlStatement.Transpile uses each audit
    ''' column name only when it is non-empty, and falls back to StartDate and EndDate for the
    ''' history pair.
    ''' </summary>
    Public Class EtlOptions
        Implements IEtlOptions

        Public Property InsertedDateColumnName As String Implements IEtlOptions.InsertedDateColumnName
        Public Property UpdatedDateColumnName As String Implements IEtlOptions.UpdatedDateColumnName
        Public Property DeletedDateColumnName As String Implements IEtlOptions.DeletedDateColumnName
        Public Property StartDateColumnName As String Implements IEtlOptions.StartDateColumnName
        Public Property EndDateColumnName As String Implements IEtlOptions.EndDateColumnName
        ''' <summary>
        ''' A current history row carries this date in its end column. Transpile writes it as
        ''' 'yyyy-MM-dd', for example '2100-01-01', and uses that same value when it gets no
        ''' options.
        ''' </summary>
        Public Property DefaultEndDate As Date = New Date(2100, 1, 1) Implements IEtlOptions.DefaultEndDate
        Public Property CurrentDateExpression As IExpression Implements IEtlOptions.CurrentDateExpression
        ''' <summary>Connection of the source tables, when it is not the target's.</summary>
        Public Property SourceTableConenction As String
        Public Property TargetConnection As String
        ''' <summary>Loads read their sources with the standard extraction query.</summary>
        Public Property StandarExtraction As Boolean
    End Class
End Namespace
