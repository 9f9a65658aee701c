''' <summary>
''' Stores one translated text for a language other than the default, tied to its source by a hash
''' and stamped with its creation time. Every constructor chains to the parameterless one, which
''' sets Date. The text constructor throws NotExpectedException for the default language, after the
''' fields are set.
''' </summary>
Public Class Translation
	Implements ITranslation

	Public Property Language As Languages Implements ITranslation.Language
	Public Property Translate As String Implements ITranslation.Translate
	Public Property Automatic As Boolean Implements ITranslation.Automatic

	Public Property Hash As String Implements ITranslation.Hash
	Public Property [Date] As Date Implements ITranslation.Date

	Public Sub New()
		Me.Date = Date.Now
	End Sub

	Public Sub New(translated As String, hash As String, lang As Languages)
		Me.New()
		Me.Translate = translated
		Me.Hash = hash
		Me.Language = lang
		If lang.IsDefaultLanguage Then
			Throw New Sydadex.Sql.NotExpectedException
		End If
	End Sub

	Public Sub New(item As ICommonBusinessItem, translated As String, lang As Languages, isAutomatic As Boolean)
		Me.New(translated, item.TranslationHash, lang)
		Me.Automatic = isAutomatic
	End Sub

End Class
