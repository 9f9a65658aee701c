' Describes one table constraint, either built by hand or copied from a ConstraintInfo, and
' renders it as a multi-line readable text. Type checks compare the ConstraintType string through
' EsEquivalente. The column list may be null, which GetColumnsCount treats as zero.
Imports Sydadex.Sql
Imports ValmeZo.Language.Literals

Public Class TableConstraint

  ''' <summary>
  ''' Lists the constraint types that involve key columns.
  ''' </summary>
  Public Shared ReadOnly KeysConstraintTypes As IEnumerable(Of String) = {"PRIMARY KEY", "FOREIGN KEY", "UNIQUE"}

  Public Property Name As String
  Public Property Schema As String
  Public Property Table As String
  Public Property Columns As IEnumerable(Of String)
  Public Property ConstraintType As String
  Public Property IsDeferrable As Boolean
  Public Property InitiallyDeferred As Boolean

  Public Sub New()
  End Sub

  Sub New(ByVal info As ConstraintInfo)
    Me.Name = info.ConstraintName
    Me.Schema = info.TableSchemaName
    Me.Table = info.TableName

    Me.ConstraintType = info.ConstraintType
    ' Any value other than the exact text NO, such as YES, counts as true.
    Me.IsDeferrable = If(info.IsDeferrable <> "NO", True, False)
    Me.InitiallyDeferred = If(info.InitiallyDeferred <> "NO", True, False)

    Me.Columns = (From c In info.Columns Select c.ColumnName).ToList
  End Sub

  Public Function GetColumnsCount() As Integer
    Return Me.Columns.EmptyIfNull.Count
  End Function

  Public ReadOnly Property IsPrimaryKey As Boolean
    Get
      Return Me.ConstraintType.EsEquivalente("PRIMARY KEY")
    End Get
  End Property

  Public ReadOnly Property IsForeignKey As Boolean
    Get
      Return Me.ConstraintType.EsEquivalente("FOREIGN KEY")
    End Get
  End Property

  Public Function Description() As String

    Dim txt As New Text.StringBuilder

    txt.AppendLine(String.Format(RestrictionNameColonParameter, Me.Name))
    txt.AppendLine()
    txt.AppendLine(String.Format(TableColonParameterDotParameter, Me.Schema.EncorchetaSiToca, Me.Table.EncorchetaSiToca))

    ' A single column is printed by name. Otherwise, any non-null list prints its count followed
    ' by the names joined by JoinComma; for example, columns A and B give a count of 2 and both
    ' names in parentheses. A null list prints no column line.
    If Me.GetColumnsCount = 1 Then
      txt.AppendLine(String.Format(ColumnColonParameter, Me.Columns.Single))
    ElseIf Me.Columns IsNot Nothing Then
      txt.AppendLine(String.Format(ColumnCountColonParameter, Me.GetColumnsCount) & $" ({Me.Columns.JoinComma})")
    End If

    txt.AppendLine()

    txt.AppendLine(String.Format(RestrictionTypeColonParameter, Me.ConstraintType))

    txt.AppendLine()

    txt.AppendLine(String.Format(IsDeferrableColonParameter, Me.IsDeferrable.SydadexSerialize))
    txt.AppendLine(String.Format(InitiallyDeferredColonParameter, Me.InitiallyDeferred.SydadexSerialize))


    Return txt.ToString

  End Function

End Class
