''' <summary>
''' Describes one published release: its name, program version, publication and expiry dates, target
''' architecture, release mode and download details.
''' </summary>
Public Class UpdateInfo
	Implements IUpdateInfo

	Public Property ReleaseName As String Implements IUpdateInfo.ReleaseName

	Public Const Filename = "UPDATES"

	Public Property PublicationDate As Date Implements IUpdateInfo.PublicationDate

	''' <summary>
	''' Ubica la descripcion de la actualización (programs, contents)
	''' </summary>
	Public Property UpdatesLocation As String Implements IUpdateInfo.UpdatesLocation

	''' <summary>
	''' Versión del programa
	''' </summary>
	Public Property Version As Version Implements IUpdateInfo.Version
	Public Property ReleaseMode As ReleaseMode Implements IUpdateInfo.ReleaseMode
	''' <summary>
	''' Read-only text taken from the DescriptionAttribute of the current ReleaseMode value, so it
	''' always follows ReleaseMode. It is not part of IUpdateInfo.
	''' </summary>
	Public ReadOnly Property ReleaseModeDescription As String
		Get
			Return Me.ReleaseMode.DescriptionAttribute
		End Get
	End Property
	Public Property Name As String Implements IUpdateInfo.Name

	Public Property VersionExpirationDate As Date Implements IUpdateInfo.VersionExpirationDate

	Public Property Architecture As Architectures Implements IUpdateInfo.Architecture

	Public Property ImmediateUpdate As Boolean Implements IUpdateInfo.ImmediateUpdate
	''' <summary>
	''' SizeInMb and MsiDownloadUri are outside IUpdateInfo, so callers can reach them only through
	''' this class.
	''' </summary>
	Public Property SizeInMb As Integer
	Public Property MsiDownloadUri As Uri

End Class
