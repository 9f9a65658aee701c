' Finds the first coordinate whose Name EsEquivalente the given text, returning the default value
' when none match.
Imports Sydadex.Sql

Public Module ExtensionesDeCoordinate

	<Runtime.CompilerServices.Extension>
	Public Function FindCoordinateFor(coordinates As IEnumerable(Of Coordinate), value As String) As Coordinate
		Return coordinates.FirstOrDefault(Function(c) c.Name.EsEquivalente(value))
	End Function
End Module
