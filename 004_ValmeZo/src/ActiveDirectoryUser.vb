' Wraps a user directory entry and exposes its account and display names, and every setter throws.
' Name joins the computer's domain name with Account, and Account falls back to the entry's
' relative name when sAMAccountName is empty or unreadable.
Imports System.DirectoryServices
Imports Sydadex.Sql

<SerializationPriority(SerializationPriorities.Default)>
Public Class ActiveDirectoryUser
	Inherits ActiveDirectoryEntity
	Implements IUser, IActiveDirectoryUser

#Region "New"

	Public Sub New(de As DirectoryEntry)
		MyBase.New(de)
	End Sub

	Public Sub New(miPath As String)
		Me.New(New DirectoryEntry(miPath))
	End Sub

#End Region

#Region "Properties"

	Public Overrides Property Name As String
		Get
			' For example, domain "CORP" and account "jdoe" give "CORP\jdoe".
			Return ActiveDirectory.ComputerDomainName & "\" & Account
		End Get
		Set(value As String)
			Throw New NotImplementedException
		End Set
	End Property

	Private ReadOnly Property sAMAccountName As String
		Get
			Try
				Return CStr(DirEntry.Properties("sAMAccountName").Value)
			Catch ex As Exception
				Return String.Empty
			End Try
		End Get
	End Property

	ReadOnly Property Account As String
		Get
			Dim ret As String = sAMAccountName
			' In VB, Nothing compares equal to String.Empty, so a missing attribute also takes
			' this fallback.
			If ret = String.Empty Then ret = DirEntry.Name
			Return ret
		End Get
	End Property

	Property FullName As String Implements IActiveDirectoryUser.FullName
		Get
			Try
				' "FullName" is tried first and "name" is used when it is empty, while any
				' exception gives an empty string.
				Dim ret As String = CStr(DirEntry.Properties("FullName").Value)
				If ret = String.Empty Then ret = CStr(DirEntry.Properties("name").Value)
				Return ret
			Catch ex As Exception
				Return String.Empty
			End Try
		End Get
		Set(value As String)
			Throw New NotImplementedException
		End Set
	End Property

#End Region

End Class
