' Carries one database-level metadata row, passed to the ItemInfo base constructor, as typed
' properties describing the database's identity, settings and state, adding no behaviour of its
' own.
Imports Sydadex.Sql
Imports Sydadex.Sql.SydadexViews

Public Class DbInfo 
	Inherits ItemInfo(Of Databases)

	Public Sub New(row As DataRow)
		MyBase.New(row)
	End Sub

	Public Property DatabaseName As String
	Public Property CreationDate As DateTime
	Public Property CompatibilityLevel As Integer
	Public Property CollationName As String
	Public Property UserAccess As String
	Public Property IsReadOnly As Boolean
	Public Property IsAutoShrink As Boolean
	Public Property State As String
	Public Property RecoveryModel As String
	Public Property Containment As String
	Public Property IsSystemDatabase As Boolean

End Class
