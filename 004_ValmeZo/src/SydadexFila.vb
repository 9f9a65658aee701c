Imports System.Dynamic

''' <summary>
''' Permite acceder a las columnas a través de Fila.Columna.
''' </summary>
Public Class SydadexFila
	Inherits DynamicObject

	Public Sub New(row As DataRow)
		Me._Row = row
	End Sub

	Private _Row As DataRow

	Public Overrides Function TryGetMember(binder As System.Dynamic.GetMemberBinder, ByRef result As Object) As Boolean
		result = Nothing
		If _Row.Table.Columns.Contains(binder.Name) AndAlso Not _Row.IsNull(binder.Name) Then
			result = _Row.Item(binder.Name)
		End If
		' Always succeeds, so unknown columns and DBNull values both read as Nothing instead
		' of raising an error.
		Return True
	End Function
End Class
