' Column node whose menu comes from the column itself; a drop callback reloads the parent folder
' so the removed column disappears.
Imports ValmeZo
Imports Sydadex.Sql
Imports DorsaVel
Namespace View

Class NodoColumna
	Inherits NodeDbFieldBase

	Private ReadOnly Table As TableInfo
	Private ReadOnly Project As Proyecto

	Public Sub New(campo As ColumnInfo, tabla As TableInfo, proj As Proyecto, ds As IDataSource)
		MyBase.New(campo)
		Table = tabla
		Project = proj
		Comandos = campo.Commands(proj, ds, AddressOf OnDropColumn)
	End Sub

	Private Sub OnDropColumn()
		If NodoPadre IsNot Nothing Then
			NodoPadre.Actualizar()
		End If
	End Sub

End Class

End Namespace
