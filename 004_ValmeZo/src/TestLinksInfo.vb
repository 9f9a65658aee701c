''' <summary>
''' Records one link-checking run: its start and end times and a dictionary of results keyed by
''' link. The link count and the run length in seconds are derived from these.
''' </summary>
Public Class TestLinksInfo
	Implements ITestLinksInfo

	Public ReadOnly Property Duration As Integer Implements ITestLinksInfo.Duration
		Get
			' TotalSeconds is a Double, so the Integer result is rounded; 90.6 seconds gives 91,
			' and an EndDate before StartDate gives a negative value.
			Return (Me.EndDate.Subtract(Me.StartDate)).TotalSeconds
		End Get
	End Property

	Public ReadOnly Property LinksCount As Integer Implements ITestLinksInfo.LinksCount
		Get
			Return LinksResult.Count
		End Get
	End Property

	''' <summary>
	''' clave el enlace a comprobar, valor si el enlace daba error o no
	''' </summary>
	Public Property LinksResult As Sydadex.Sql.Dictionary Implements ITestLinksInfo.LinksResult

	Public Property StartDate As Date Implements ITestLinksInfo.StartDate
	Public Property EndDate As Date Implements ITestLinksInfo.EndDate

	Public Sub New(startDate As Date, endDate As Date, dic As Sydadex.Sql.Dictionary)
		Me.StartDate = startDate
		Me.EndDate = endDate
		Me.LinksResult = dic
	End Sub

End Class
