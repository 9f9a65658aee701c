''' <summary>
''' Names a table column for the typed builder overloads, with T fixing the value type.
''' </summary>
Public Class SqlColumn(Of T)

  Public ReadOnly Property ColumnName As String

  Public Sub New(ByVal columnName As String)
    _ColumnName = columnName
  End Sub

  Public Overrides Function ToString() As String
    Return Me.ColumnName
  End Function

End Class
