' Holds one table index built from an IndexInfo record and renders it as text. The IndexInfo
' constructor copies names and counts as they are and turns the textual clustered and unique
' values into booleans. Description builds a multi-line summary whose first line comes from
' SqlDescription, which picks the index kind from the flags.
Imports System.Text

<Sql.SDL("TABLE INDEX")>
Public Class TableIndex

    Public Property Name As String
    Public Property IsClustered As Boolean
    Public Property IsUnique As Boolean
    Public Property IsPrimary As Boolean
    Public Property IsDisabled As Boolean

    Public Property Schema As String
    Public Property Table As String
    Public Property Column As String
    Public Property ColumnsCount As Integer

    Public Property ConstraintName As String

    Sub New()

    End Sub

    ''' <summary>
    ''' IsClustered and IsUnique come in as values tested with EsEquivalente against "CLUSTERED" and
    ''' "UNIQUE", so a value that does not match leaves the flag False.
    ''' </summary>
    Public Sub New(info As IndexInfo)
        Me.Name = info.IndexName
        Me.Schema = info.SchemaName
        Me.Table = info.TableName
        Me.Column = info.ColumnName
        Me.IsClustered = info.IsClustered.EsEquivalente("CLUSTERED")
        Me.IsPrimary = info.IsPrimaryKey
        Me.IsUnique = info.IsUnique.EsEquivalente("UNIQUE")
        Me.IsDisabled = info.IsDisabled
        Me.ColumnsCount = info.ColumnsCount
        Me.ConstraintName = info.ConstraintName
    End Sub

    ''' <summary>
    ''' A ConstraintName that IsNullOrEmpty accepts counts as no constraint.
    ''' </summary>
    Public Function HasConstraint() As Boolean
        Return Not Me.ConstraintName.IsNullOrEmpty
    End Function

#Region "Description"

    Public Function Description() As String
        Dim sb As New StringBuilder
        sb.AppendLine(Me.SqlDescription)
        sb.AppendLine(String.Format(Language.Literals.IndexNameColonParameter, Me.Name))

        sb.AppendLine()

        sb.AppendLine(String.Format(Language.Literals.TableColonParameterDotParameter, Me.Schema.EncorchetaSiToca, Me.Table.EncorchetaSiToca))
        ' Only an index of exactly one column is named, because Column holds a single name; any
        ' other count, including 0, prints the number instead.
        If Me.ColumnsCount = 1 Then
            sb.AppendLine(String.Format(Language.Literals.ColumnColonParameter, Me.Column))
        Else
            sb.AppendLine(String.Format(Language.Literals.ColumnCountColonParameter, Me.ColumnsCount))
        End If

        sb.AppendLine()

        sb.AppendLine(String.Format(Language.Literals.IsPrimaryKeyColonParameter, Me.IsPrimary.SydadexSerialize))
        sb.AppendLine(String.Format(Language.Literals.IsUniqueColonParameter, Me.IsUnique.SydadexSerialize))
        sb.AppendLine(String.Format(Language.Literals.IsClusteredColonParameter, Me.IsClustered.SydadexSerialize))
        sb.AppendLine(String.Format(Language.Literals.IsDisabledColonParameter, Me.IsDisabled.SydadexSerialize))
        Return sb.ToString
    End Function

#End Region

    Public Function SqlDescription() As String
        Dim asc As String = Nothing
        ' The primary flag is checked first, so an index with IsPrimary and IsUnique both set is
        ' written as "PRIMARY KEY" plus the name passed through EncorchetaSiToca.
        If Me.IsPrimary Then
            asc = "PRIMARY KEY"
        ElseIf Me.IsUnique Then
            asc = "UNIQUE INDEX"
        Else
            asc = "NONUNIQUE INDEX"
        End If
        Return $"{asc} {Me.Name.EncorchetaSiToca}"
    End Function

End Class
