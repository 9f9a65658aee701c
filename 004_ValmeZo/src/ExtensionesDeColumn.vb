Imports Sydadex.Sql

Public Module ExtensionesDeColumn
	<Runtime.CompilerServices.Extension>
	Public Function UniqueIndexType(c As IColumn) As String
		Dim types As New List(Of String)
		If c.IsUnique Or c.IsNonUnique Then
			types.Add(If(c.IsUnique, "UNIQUE", "NONUNIQUE"))
			If c.IsClustered Then types.Add("CLUSTERED")
		End If
		Return types.JoinSpace.NullIfEmpty
	End Function


	<System.Runtime.CompilerServices.Extension>
	Public Function IsRowVersion(column As DataColumn) As Boolean
		' Both the byte array data type and the timestamp SQL type must hold.
		Return column.DataType Is GetType(Byte()) AndAlso column.SqlType = "timestamp"
	End Function

End Module
