Partial Public Class ColumnInfo

	''' <summary>
	''' Whether the column is part of a business key: a unique index of its table that is not the
	''' primary key.
	''' </summary>
	Public Function IsBk() As Boolean

		Return Table IsNot Nothing AndAlso Table.Indexes.EmptyIfNull.Any(Function(ix) ix.IsUnique = "UNIQUE" AndAlso Not ix.IsPrimaryKey AndAlso ix.ColumnName = ColumnName)

	End Function

	''' <summary>
	''' The data source of the column's table.
	''' </summary>
	Public ReadOnly Property DataSource As IDataSource
		Get
			Return Table?.DataSource
		End Get
	End Property

End Class
