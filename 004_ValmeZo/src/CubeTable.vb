Imports Sydadex.Sql
Imports System.Runtime.CompilerServices

<SerializationPriority(SerializationPriorities.VeryHigh)>
Public Class CubeTable
	Implements ITable


	''' <summary>
	''' Tablas que van implicitamente unidas a la tabla "maestra" de la consulta dentro del fichero Sydadex Sql
	''' </summary>
	Public Property AdditionalTables As IEnumerable(Of String) Implements ITable.AdditionalTables

	''' <summary>
	''' Alias of the table
	''' </summary>
	Public Property DetailTableAlias As String
	Public Property IsTimeTable As Boolean Implements ITable.IsTimeTable
	Public Property MonthColumn As String Implements ITable.MonthColumn

	Public Property OrderColumns As IEnumerable(Of String) Implements ITable.OrderColumns

	Public Property PkColumns As IEnumerable(Of String) Implements ITable.PkColumns

	''' <summary>
	''' Column identifying if the rows in the table are quarters
	''' </summary>
	Public Property QuarterColumn As String Implements ITable.QuarterColumn

	''' <summary>
	''' Number of rows of the table
	''' </summary>
	Public Property RowsCount As Integer Implements ITable.RowsCount

	Public Property Subquery As ISydadexConsulta Implements ITable.Subquery

	Public Property TableAlias As String Implements ITable.TableAlias

	Public Property TableColumns As IEnumerable(Of ITableColumn) Implements ITable.TableColumns

	Public Property TableName As String Implements ITable.TableName

	Public Property WhereClause As IExpression Implements ITable.WhereClause

	Public Property YearColumn As String Implements ITable.YearColumn

	Public Property Catalog As ICatalog Implements ITable.Catalog
	Public Property Diagram As IDiagram Implements ITable.Diagram
	Public Property Materialize As Boolean Implements ITable.Materialize
	Public Property SecurityJoin As IJoin Implements ITable.SecurityJoin

	Public Sub New(cube As Cube, query As IAtomicQuery)
		' Schema "[Sales_a1b2c3d4]" and query "Q1" give "[Sales_a1b2c3d4].Q1". A cube without a
		' catalog has no schema, which gives ".Q1".
		Me.TableName = $"{cube.DataBaseSchema}.{query.Name}"
		' The alias is the bare query name, without the schema.
		Me.TableAlias = query.Name
	End Sub
End Class
