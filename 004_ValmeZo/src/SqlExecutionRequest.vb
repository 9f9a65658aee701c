' Records one SQL command run: its text, the DbCommand, start and end times, affected row count
' and any exception, together with the SydadexSqlExecutionRequest it belongs to. SqlInfo turns
' this into a commented log text. It holds the SQL, then timing lines as far as they are known,
' then an error block when an exception was stored.
Imports System.Data.Common
Imports System.Text
Imports ValmeZo.Language.Literals

Friend Class SqlExecutionRequest

  Public Property Sql As String
  Public Property StartDate As Date?
  Public Property EndDate As Date?
  Public Property RecordsAffected As Integer?
  Public Property SydadexSql As SydadexSqlExecutionRequest
  Public Property Command As DbCommand
  Public Property Exception As Exception

  Public Sub New(ByVal cronosql As SydadexSqlExecutionRequest, ByVal sql As String)
    Me.SydadexSql = cronosql
    Me.Sql = sql
  End Sub

  Public ReadOnly Property Duration As TimeSpan
    Get
      ' Duration is the default zero TimeSpan until EndDate is set, and it relies on StartDate
      ' having been set first.
      If Me.EndDate.HasValue Then
        Return Me.EndDate.Value.Subtract(Me.StartDate.Value)
      Else
        Return Nothing
      End If
    End Get
  End Property

  Public ReadOnly Property SqlInfo As String
    Get
      Dim txt As New StringBuilder

      txt.AppendLine(Me.Sql)
      txt.AppendLine()
      If Me.StartDate.HasValue Then
        txt.AppendLine(String.Format(DoubleHyphenStartTimeColonParameter, If(Me.StartDate.HasValue, Me.StartDate.Value.ToIsoFormatWithTime, String.Empty)))
        If Me.EndDate.HasValue Then
          txt.AppendLine(String.Format(DoubleHyphenEndTimeColonParameter, If(Me.EndDate.HasValue, Me.EndDate.Value.ToIsoFormatWithTime, String.Empty)))
          txt.AppendLine(String.Format(DoubleHyphenTotalTimeColonParameterSeconds, Me.Duration.TotalSeconds))
          If Me.RecordsAffected.HasValue Then
            txt.AppendLine(String.Format(DoubleHyphenNumberOfRecordsColonParameter, Me.RecordsAffected))
          End If
        End If
      Else
        ' With no start time of its own, the request falls back to the parent's CommentInfo only
        ' when the parent holds this single item and has started.
        If Me.SydadexSql.Items.Count = 1 AndAlso Me.SydadexSql.StartDate.HasValue Then
          txt.AppendLine(Me.SydadexSql.CommentInfo)
        Else
          txt.AppendLine(DoubleHypensQueryExecutionHasNotStarted)
        End If
      End If

      If Me.Exception IsNot Nothing Then
        txt.AppendLine()
        txt.AppendLine("-- ERROR --")
        txt.AppendLine(Me.Exception.Message.CommentSql)
        txt.AppendLine("-- ERROR --")
      End If

      txt.AppendLine()

      Return txt.ToString

    End Get
  End Property

End Class
