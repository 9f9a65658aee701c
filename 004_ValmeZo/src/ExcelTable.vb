Imports Sydadex.Sql

<SDL("EXCEL TABLE")>
Public Class ExcelTable
Public Property Filename As String
Public Property Name As String
Public Property TargetTableName As String 'Si es null se usara el nombre de la pestaña para el destino

Public Sub New(name As String)
	Me.Name = name
End Sub

Public Sub New()
End Sub

''' <summary>
''' Only Nothing falls back to Name. An empty TargetTableName is returned unchanged.
''' </summary>
Public Function ActualTargetTableName() As String
	If TargetTableName Is Nothing Then
		Return Name
	Else
		Return TargetTableName
	End If
End Function
End Class
