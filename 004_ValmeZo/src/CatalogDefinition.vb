' Defines file-backed catalog and report definitions, built either from a directory (children come
' from BuildItems) or from a single file. Setting Items makes each child point back to its owner
' through Parent. A catalog takes Name and Guid from its file text. A report takes Name from its
' file name and can open its content as a Dashboard, asking for a password through a shared event
' when the text is encrypted. Optional save and delete URLs change whether a report counts as
' read-only and how it is deleted.
Imports Sydadex.Sql

<SerializationPriority(SerializationPriorities.Lowest)>
Public Class CatalogDefinition
	Inherits ServerFileDefinition
	Implements ICatalogDefinition
	Implements ISource

	Public Property Items() As IEnumerable(Of ICatalogDefinition) Implements ICatalogDefinition.Items
		Set(value As IEnumerable(Of ICatalogDefinition))
			' A null collection becomes empty, so nothing is reparented. Otherwise each child,
			' taken as a ServerFileDefinition, gets this instance as Parent before the collection
			' is stored.
			value.EmptyIfNull().ForEach(Sub(cat As ServerFileDefinition) cat.Parent = Me)
			_Items = value
		End Set
		Get
			Return _Items
		End Get
	End Property
	Private _Items As IEnumerable(Of ICatalogDefinition)

	''' <summary>
	''' A catalog is a bulk source under its own name.
	''' </summary>
	Private Property ISource_Name As String Implements ISource.Name
		Get
			Return Name
		End Get
		Set(value As String)
			Name = value
		End Set
	End Property

	Public Sub New()
		MyBase.New()
	End Sub
	Public Sub New(uri As Uri)
		Me.New(uri.ConvertTo(Of IReadableFileLocation))
	End Sub
	Public Sub New(dir As IDirectoryLocation)
		MyBase.New(dir)
		Me.BuildItems(dir)
	End Sub

	Private Sub RefreshNameAndGuid()
		' Try absorbs read failures, so an unreadable or empty file leaves Guid and Name
		' unchanged.
		Dim txt = [Try](Function() Me.ReadAllText())
		If txt.IsNotNullOrEmpty Then
			Me.Guid = txt.TryReadProperty(Of String)("Guid")
			Me.Name = txt.TryReadProperty(Of String)("Name")
		End If
	End Sub

	''' <summary>
	''' readNameAndGuid lets derived classes skip reading the file text during construction.
	''' </summary>
	Protected Sub New(file As IReadableFileLocation, readNameAndGuid As Boolean)
		MyBase.New(file)
		If readNameAndGuid Then RefreshNameAndGuid()
	End Sub

	Public Sub New(file As IReadableFileLocation)
		Me.New(file, True)
	End Sub

	Public Sub New(file As IReadableFileLocation, directory As IDirectoryLocation)
		MyBase.New(file, directory)
		RefreshNameAndGuid()
	End Sub
End Class

Public Class ReportDefinition
	Inherits ServerFileDefinition
	Implements IReportDefinition

	Public Property Items() As IEnumerable(Of IReportDefinition) Implements IReportDefinition.Items
		Set(value As IEnumerable(Of IReportDefinition))
			value.EmptyIfNull().ForEach(Sub(rep As ServerFileDefinition) rep.Parent = Me)
			_Items = value
		End Set
		Get
			Return _Items
		End Get
	End Property
	Private _Items As IEnumerable(Of IReportDefinition)

	Public Property SaveUrl As Uri Implements IReportDefinition.SaveUrl
	Public Property DeleteUrl As Uri Implements IReportDefinition.DeleteUrl

	Public Overrides ReadOnly Property IsReadOnly As Boolean
		Get
			' A file location decides by its own read-only flag. Any other location is read-only
			' only when SaveUrl is unset.
			Return If(TypeOf Location Is IFileLocation, ExtensionesDeObject_Common.Cast(Of IFileLocation)(Location).IsReadOnly, SaveUrl Is Nothing)
		End Get
	End Property

	Public Overrides ReadOnly Property AllowDelete As Boolean
		Get
			' A DeleteUrl allows deletion even when the base would refuse it.
			Return MyBase.AllowDelete OrElse DeleteUrl IsNot Nothing
		End Get
	End Property

	Public Sub New()
		MyBase.New()
	End Sub

	Public Sub New(dir As IDirectoryLocation)
		MyBase.New(dir)
		Me.BuildItems(dir)
	End Sub

	Public Sub New(file As IReadableFileLocation)
		MyBase.New(file)
		Me.Name = file.FileNameWithoutExtension
	End Sub

	Public Sub New(file As IReadableFileLocation, directory As IDirectoryLocation)
		Me.New(file)
		Dim txt = file.TryReadAllText
		' Only Guid comes from the text; Name keeps the file name set by the chained constructor.
		If txt.IsNotNullOrEmpty Then Me.Guid = txt.TryReadProperty(Of String)("Guid")
	End Sub

	Private Function ReadTextWithPasswordIfNeeded() As String
		Dim txt = If(Me IsNot Nothing, Me.ReadAllText, Nothing)
		' Subscribers to the shared event supply a password or cancel. Before decryption, the
		' header is removed, whitespace is trimmed and the lines are joined.
		If txt.IsEncrypted Then
			Dim args = New AskPasswordEventArgs()
			RaiseEvent AskReportPasswordEvent(Me, args)
			If args.Cancel Then Throw New UserCancelledException

			txt = txt.RemoveYamlHeader.TrimAllWhitespace
			txt = txt.Lineas.Join(String.Empty).Decrypt(args.Password)
		End If

		Return txt
	End Function

	Public Function ReadDocument() As Dashboard Implements IReportDefinition.ReadDocument
		Try
			Dim readText As String = Nothing
			Dim result As Dashboard = Nothing
			' The second step deserializes readText, so it must be added after the step that fills
			' readText.
			SessionInformation.Add("ReadDashboard", Sub() readText = If(Me IsNot Nothing, ReadTextWithPasswordIfNeeded, Nothing))
			SessionInformation.Add("SydadexDeserializeDashboard", Sub() result = readText.SydadexDeserialize(Of Dashboard))
			result.ReportDefinition = Me
			result.ForceInitialization()
			Return result
		Catch UCE As UserCancelledException
			Throw
		Catch BPW As BadPasswordException
			Throw
		Catch UAE As UserAcceptedException
			Throw
		Catch ex As Exception
			Throw New OpeningReportException(Me, ex)
		End Try
	End Function

	Public Overrides Sub Delete()
		' With a DeleteUrl set, this definition is posted to it as JSON instead of using the base
		' deletion.
		If DeleteUrl IsNot Nothing Then
			DeleteUrl.HttpPost(Me.SydadexSerialize, MimeType.Json, Nothing)
		Else
			MyBase.Delete()
		End If
	End Sub

	''' <summary>
	''' The event is shared, so one set of handlers serves every report.
	''' </summary>
	Public Shared Event AskReportPasswordEvent(definition As ReportDefinition, e As AskPasswordEventArgs)
End Class
