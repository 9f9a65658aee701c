' Shared base for table and view wrappers. It finds which project catalogs use this object, which
' it rebuilds as a CommonTable from schema and name. The list is cached until
' ForgetCatalogReferences clears it.
Imports ValmeZo
Imports ValmeZo.EnumExtensionMethods
Imports ValmeZo.Language
Imports Sydadex.Sql
Public MustInherit Class TableOrViewStatementInfo
	Inherits StatementInfo


	''' <summary>
	''' obtiene los catálogos que tienen referencias a esta tabla
	''' </summary>
	Public ReadOnly Property CatalogsWithReference As IEnumerable(Of ICommonCatalog)
		Get

			Dim result = _CatalogsWithReference
			If result Is Nothing Then
				' Double-checked lock on the file: the field is read again inside the lock, so
				' concurrent callers build the list only once.
				SyncLock SydadexFile
					result = _CatalogsWithReference
					If result Is Nothing Then
						Dim time = Date.Now
						Dim thisTable = CreateITable()

						result =
								Project.Catalogs.
								   Where(Function(cat) cat.UsesTable(thisTable)).
								   ToList
						_CatalogsWithReference = result
					End If
				End SyncLock

			End If

			Return result
		End Get
	End Property

	Public ReadOnly Property CatalogsWithReferenceCount As Integer
		Get
			Return CatalogsWithReference.Count
		End Get
	End Property

	Public Shared OnProperty As Double = 0
	Public Shared Checking As Double = 0
	Private _CatalogsWithReference As IEnumerable(Of ICommonCatalog)
	Sub New(ByVal [file] As SydadexFile, ByVal i As IStatement)
		MyBase.New([file], i)
  End Sub

	Public Function CreateITable() As ITable
		Return New CommonTable(
			Me.MainIdentifier.Schema,
			Me.MainIdentifier.Name)
	End Function


	''' <summary>
	''' debe invocarse cada vez que haya un create de por medio
	''' </summary>
	Public Sub ForgetCatalogReferences()
		' Clearing the field makes the next read of CatalogsWithReference scan the catalogs again.
		_CatalogsWithReference = Nothing
	End Sub

End Class
