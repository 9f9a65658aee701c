' Per-user settings, mainly the recent-files list, persisted as serialized text in a file. Read
' loads the file when it exists and falls back to a new instance if the file is absent or
' deserialization gives Nothing. It then subscribes to collection changes, so each change to
' RecentFiles rewrites the whole object through Save.
Imports System.IO

Public MustInherit Class UserProperties(Of T As RecentFile)
	Implements IUserProperties(Of T)

	Public FileInfo As IO.FileInfo

	Protected MustOverride ReadOnly Property FicheroSettings As IO.FileInfo

	Private _ArchivosRecientes As RecentFileCollection(Of T)

	Public Property RecentFiles As RecentFileCollection(Of T)
		Get
			Return Me._ArchivosRecientes
		End Get
		Set(ByVal value As RecentFileCollection(Of T))
			Me._ArchivosRecientes = value
		End Set
	End Property

	<Sql.NoSerialize>
	Private ReadOnly Property IUserProperties_RecentFiles As IEnumerable(Of T) Implements IUserProperties(Of T).RecentFiles
		Get
			Return Me._ArchivosRecientes
		End Get
	End Property

	Public Sub New()
		Me.RecentFiles = New RecentFileCollection(Of T)
		' FicheroSettings is overridable and is called from the base constructor, so a subclass
		' override runs before the subclass's own constructor body.
		Me.FileInfo = Me.FicheroSettings
	End Sub

	Protected Overridable Sub SubscribeCollectionsChanged()
		' Only the collection held at subscription time is watched; a collection assigned to
		' RecentFiles afterwards does not trigger saves.
		AddHandler Me.RecentFiles.CollectionChanged, Sub() Save()
	End Sub

	Public Sub Save()
		Me.FileInfo.TryWriteText(Me.SydadexSerialize())
	End Sub

	Protected Overloads Shared Function Read(Of TProperties As UserProperties(Of T))(fi As IO.FileInfo) As TProperties

		Dim output As TProperties = Nothing
		If fi.ExistsNow Then
			output = fi.TrySydadexDeserialize(Of TProperties)
		End If
		' Only the fallback instance is pointed at fi here.
		If output Is Nothing Then
			output = GetType(TProperties).Create(Nothing)
			output.FileInfo = fi
		End If
		' Runs on both paths, after loading has filled RecentFiles, so loading itself does not
		' trigger a save.
		output.SubscribeCollectionsChanged()

		Return output
	End Function

End Class
