' Maps one row of the audit.Sessions table as an ITableRow, with SessionGuid as the primary key
' and nullable columns for the release id and end date.
Imports Sydadex.Sql

<NonTranslatableDescription("audit.Sessions")>
Public Class AuditSession
	Implements ITableRow

	''' <summary>
	''' The key is a String, not a Guid, so its format is whatever the writer stores.
	''' </summary>
	<PrimaryKey> Public Property SessionGuid As String
	Public Property IdRelease As Integer?
	Public Property CreationDate As Date
	Public Property EndDate As Date?
	Public Property ReleaseName As String
	Public Property ReleaseVersion As String
	Public Property ApplicationName As String
	Public Property ApplicationVersion As String
	Public Property NetCoreVersion As String
	Public Property DeviceGuid As String
	Public Property Licence As String
	Public Property MachineName As String
	Public Property Domain As String
	Public Property UserName As String
	Public Property TimeZoneIanaCode As String
End Class
