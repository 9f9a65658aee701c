' Column folder whose children are column nodes carrying the table, project and data source that
' their column commands need.
Imports ValmeZo
Imports Sydadex.Sql
Imports DorsaVel

Namespace View

Class NodoCarpetaCalumnas
	Inherits NodeDatabaseFieldsFolder

	Public Sub New(tabla As TableInfo, proj As Proyecto, ds As IDataSource)
		MyBase.New(tabla)
		ConstructorNodos = Function(ByVal o As Object)
							   Return New NodoColumna(o, tabla, proj, ds)
						   End Function
	End Sub

End Class
End Namespace
