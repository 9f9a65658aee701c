' Holds a grid's columns and display options on top of the row data in ObjectData. It also derives
' summary and filter flags, and fills in missing column formats from the data.
Imports Sydadex.Sql
Imports System.Runtime.CompilerServices
Imports System.Text.Json

Public Class DxGrid
	Inherits ObjectData

	Public Const Key As String = "_Key"

	Property Columns As List(Of GridColumnElement)
	Property SearchPanel As SearchPanelElement
	Property HeaderFilter As HeaderFilterElement
	Property FilterRow As FilterRowElement
	Property Appearance As AppearanceElement

	ReadOnly Property HasSummary As Boolean
		Get
			Return Me.Columns.Any(Function(c) c.HasSummary)
		End Get
	End Property

	ReadOnly Property AnyColumnHasHeaderFiltering As Boolean
		Get
			' A column counts only when AllowHeaderFiltering is set and True; Nothing counts as
			' off.
			Return Me.Columns.Any(Function(c) c.AllowHeaderFiltering IsNot Nothing AndAlso c.AllowHeaderFiltering.Value)
		End Get
	End Property

	''' <summary>
	''' Needs Data loaded first. It takes the type of the first non-null value in each column
	''' without a Format and uses that type's default format, while all-null columns stay
	''' unformatted.
	''' </summary>
	Sub CalculateFormats()

		For Each c As GridColumnElement In Me.Columns
			If c.Format IsNot Nothing Then Continue For

			Dim v As Object = Me.Data.Select(Function(row) row(c.Name)).SkipNulls.FirstOrDefault
			If v Is Nothing Then Continue For

			c.Format = v.GetType.DefaultStringFormat

		Next

	End Sub

End Class
