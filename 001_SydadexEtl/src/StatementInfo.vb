' Base for every wrapper around a parsed statement of a project file. It keeps the statement and
' its file, reaches the project through the file, and exposes name, type, icon and references.
' Subclasses must supply GetInstructionType, which Type returns. Duplicate detection scans every
' statement of every project file.
Imports ValmeZo
Imports Sydadex.Sql
Public MustInherit Class StatementInfo
	Public ReadOnly Instruccion As IStatement
	Private _SydadexFile As SydadexFile
	Private _Referencias As List(Of IIdentifier)

	Public MustOverride Function GetInstructionType() As String
	Public ReadOnly Property SydadexFile As SydadexFile
		Get
			Return _SydadexFile
		End Get

	End Property
	Public Overridable ReadOnly Property Icon As Images16
		Get
			Return Images16.ActiveDirectoryUserProperty_16x16
		End Get
	End Property

	Public ReadOnly Property Type As String
		Get
			Return GetInstructionType()
		End Get
	End Property

  Sub New(ByVal file As SydadexFile, ByVal i As IStatement)
    Instruccion = i
    _SydadexFile = file
  End Sub
	Public ReadOnly Property HasParent As Boolean
		Get
			' A parent counts only when it is not a Statements block, or when that block has a
			' parent of its own, so a statement directly inside a top-level Statements list has
			' none.
			Return Instruccion.Parent IsNot Nothing AndAlso (Instruccion.Parent.Type <> InstructionType.Statements OrElse Instruccion.Parent.Parent IsNot Nothing)
		End Get
	End Property
	Public ReadOnly Property Project As Proyecto
		Get
			Return Me.SydadexFile.Project
		End Get
	End Property

	Public Overridable ReadOnly Property Name As String
		Get
			' A statement without a main identifier falls back to the description text of its
			' type.
			If Instruccion.MainIdentifier Is Nothing Then
				Return Instruccion.Type.DescriptionAttribute
			Else
				Return Instruccion.MainIdentifier.FullName
			End If
		End Get
	End Property
	Public Function Referencias() As List(Of IIdentifier)
		' Cached on the first call; later calls return the same list.
		If _Referencias Is Nothing Then
			_Referencias = Instruccion.Identifiers
		End If
		Return _Referencias
	End Function

	Public Function ContieneReferenciaA(ByVal nombreCompleto As String) As Boolean
		Return Referencias.Any(Function(s) s.FullName.EsIgualA(nombreCompleto))
	End Function

	Public ReadOnly Property NameInvariant As String
		Get
			Return Name.ToUpperInvariant
		End Get
	End Property
	Public ReadOnly Property MainIdentifier As IIdentifier
		Get
			Return Instruccion.MainIdentifier
		End Get
	End Property
	Public ReadOnly Property TipoCreate As InstructionType
		Get
			Return Instruccion.Type
		End Get
	End Property
	Public ReadOnly Property Location As Location
		Get
			Return Instruccion.Location
		End Get
	End Property

	Public Overridable Function EstaRepetido() As Boolean
		For Each file In Project.SydadexFiles
			For Each ob In file.Instrucciones
				' Another statement of the same type whose main identifier equals this Name counts
				' as a repeat; the statement itself is excluded by reference.
				If ob IsNot Instruccion AndAlso ob.Type = TipoCreate AndAlso ob.MainIdentifier.EsIgualA(Me.Name) Then
					Return True
				End If
			Next
		Next
		Return False
	End Function

	Public Function ExisteFicheroCreate() As Boolean
		Return Me.SydadexFile?.FileInfo.ExistsNow()
	End Function


	Public Function SydadexSql() As String
		Return Instruccion.SydadexSql
	End Function

	Public Overrides Function ToString() As String
		' Returns only the first line of the statement's text.
		Return CType(Instruccion, Object).
						ToString.
						Lines.
						FirstOrDefault
	End Function


End Class
