' Lists a catalog's objects in a tree whose children are NodoCronoObjetoExtendido2 nodes that
' share the formula panel p.
Imports ValmeZo

Namespace Reports

	Public Class NodoCronoObjetosExtendido2
		Inherits NodoCronoObjetos

		Public Sub New(ByVal cat As ICommonCatalog, p As IPanelFormula)
			MyBase.New(cat)
			ConstructorNodos = Function(ob) New NodoCronoObjetoExtendido2(DirectCast(ob, ICommonBusinessItem), p)
		End Sub
	End Class
End Namespace
