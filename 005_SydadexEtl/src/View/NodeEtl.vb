' Root ETL folder of the project tree; its children, a jobs node and then a main-procedures node,
' are built whenever children are requested.
Imports ValmeZo
Imports ValmeZo.Language.Literals
Imports DorsaVel

Namespace View
Public Class NodeEtl
	Inherits NodoCarpeta

	Public Sub New(p As Proyecto)
		Texto = "ETL"
		Comandos = {ActualizarCommand}
		ObtenedorHijos = Function() GetChildren(p)
	End Sub

	Private Iterator Function GetChildren(p As Proyecto) As IEnumerable(Of Nodo)
		Yield New NodeJobs(p)
		Yield New NodoProcedimientosPrincipales(p)
	End Function
End Class
End Namespace
