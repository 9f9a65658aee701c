' Declares attribute types that attach metadata to assemblies, classes or members.
' AssemblyColorAttribute keeps a NamedColor made from a name or from red, green and blue parts.
' Most of the other attributes keep a single description or pattern string.
' ExtensionDescriptionAttribute parses a pipe-separated list of wildcard extensions once, in its
' constructor. From that list it keeps the first pattern and two joined forms that ToFilter
' combines.
Imports ValmeZo.Language
Imports Sydadex.Sql

<AttributeUsage(AttributeTargets.Assembly)>
Public Class AssemblyColorAttribute
    Inherits Attribute

    Public ReadOnly Color As NamedColor

    Sub New(name As String)
        Me.Color = New NamedColor With {.Name = name}
    End Sub

    Sub New(r As Integer, g As Integer, b As Integer)
        Me.Color = New NamedColor(r, g, b)
    End Sub

End Class

''' <summary>
''' Esta clase solo es para testing.
''' </summary>
Public Class JustForTestingProposesAttribute
    Inherits Attribute
End Class

''' <summary>
''' Atributo para los scripts unitarios de migracion de la base de datos de una aplicacion
''' </summary>
Public Class CheckMigrationAttribute
    Inherits Attribute

    Public Property Description As String

    Sub New(ByVal description As String)
        Me.Description = description
    End Sub
End Class

Public Class PatternAttribute
    Inherits Attribute

    Public Property Pattern As String

    Public Sub New(pattern As String)
        Me.Pattern = pattern
    End Sub

End Class

Public Class ExtensionDescriptionAttribute
    Inherits DescriptionAttribute

    Public Property Pattern As String

    ''' <summary>
    ''' Puts the Description first, then the comma-joined extensions in parentheses, then a bar,
    ''' then the semicolon-joined extensions. Both joined forms are prepared by ReadExtensions.
    ''' </summary>
    Public ReadOnly Property ToFilter As String
        Get
            Return $"{Description} ({ComaSeparatedExtensions})|{SemicolonSeparatedExtensions}"
        End Get
    End Property

    ''' <summary>
    ''' These are set only in ReadExtensions and are read by ToFilter.
    ''' </summary>
    Private ComaSeparatedExtensions, SemicolonSeparatedExtensions As String

    Private _Extensions As IEnumerable(Of String)

    Public Sub New(description As String, extension As String)
        MyBase.New(description)
        ReadExtensions(extension)
    End Sub

    Public Sub New(type As Type, literalName As String, extension As String)
        MyBase.New(type, literalName)
        ReadExtensions(extension)
    End Sub

    ''' <summary>
    ''' Splits the text on "|" and trims each piece. Select is lazy, so each enumeration of
    ''' _Extensions splits the text again. Pattern is set from the first piece, and the joined
    ''' strings are built, before the check. An entry without a leading "*." therefore throws
    ''' SydadexException naming the Description after those fields are already set. An empty string
    ''' gives one empty entry, which fails that check.
    ''' </summary>
    Private Sub ReadExtensions(extension As String)
        _Extensions = extension.Split("|").Select(Function(s) s.Trim)
        Pattern = Me.Extensiones.First
        ComaSeparatedExtensions = Join(", ", Me.Extensiones)
        SemicolonSeparatedExtensions = Join(";", Me.Extensiones)
        For Each p In Me.Extensiones
            If Not p.StartsWith("*.") Then
                Throw New SydadexException(String.Format(Literals.BadExtensionDefinitionExceptionMessage, Description))
            End If
        Next
    End Sub

    Friend ReadOnly Property Extensiones As IEnumerable(Of String)
        Get
            Return _Extensions
        End Get
    End Property

End Class
