''' <summary>
''' Wraps a Uri as a read-only file location. FileName and Localizator are taken from the Uri, and
''' ReadAllBytes downloads it with the current web token's authorization header. Exists reports
''' whether a full read succeeds, and serialization writes only the Uri.
''' </summary>
<Sql.SDL("URI LOCATION")>
<Sql.ObsoleteName("SYDADEX SERVER LOCATION")>
Public Class UriLocation
       Implements Common.IReadableFileLocation, Sql.ICustomSerialize

       ''' <summary>
       ''' En este objeto se encapsulan las direcciones de la siguiente forma, ya que casi siempre tienen que ir siempre encodeadas.
       ''' </summary>
       <Sql.ObsoleteName("InvariantAddress")>
       Public Property Uri As Uri
	Public ReadOnly Property FileName As String Implements IReadableFileLocation.FileName
		Get
			' Returns Nothing when Uri is unset, whereas Localizator needs Uri to be set.
			Return Me.Uri?.GetFilename
		End Get
	End Property
	Public ReadOnly Property Localizator As String Implements ILocation.Localizator
		Get
			Return Me.Uri.AbsoluteUri
		End Get
	End Property

	Public Sub New()

	End Sub
	Public Sub New(uri As Uri)
		Me.Uri = uri
	End Sub
	Public Sub New(uri As String)
		Me.Uri = uri.ToUri
	End Sub
	''' <summary>
	''' Any exception during the read counts as "does not exist", whatever its cause, and the whole
	''' content is fetched just to check.
	''' </summary>
	Public Function Exists() As Boolean Implements IReadableFileLocation.Exists
		Try
			Call Me.ReadAllText()
			Return True
		Catch ex As Exception
			Return False
		End Try
	End Function

	''' <summary>
	''' A Uri location has no parent directory, so callers always get Nothing.
	''' </summary>
	Public Function ParentDirectory() As IDirectoryLocation Implements IReadableFileLocation.ParentDirectory
		Return Nothing
	End Function

	Public Function ReadAllBytes() As Byte() Implements IReadableFileLocation.ReadAllBytes
           ' The token is Nothing when no WebToken is current, and the download still goes ahead.
           Dim token = WebToken.Current?.AuthorizationHeader
           Return Me.Uri.DownloadBytes(token, Nothing)
       End Function

	Public Sub Delete() Implements IReadableFileLocation.Delete
		Throw New NotImplementedException
	End Sub

       Public Function SerializeAs() As Object Implements Sql.ICustomSerialize.SerializeAs
		Return Me.Uri
       End Function
   End Class
