Namespace Global.Sydadex.Sql
    ''' <summary>
    ''' Parsed multipart name. Parts are kept without brackets; FullName brackets each of them.
    ''' </summary>
    Public Class Identifier
        Implements IIdentifier

        ''' <summary>
        ''' Parts are stored unbracketed and in written order, so the last one is the object name
        ''' and the earlier ones are schema, database and server.
        ''' </summary>
        Private ReadOnly _Parts As List(Of String)

        ''' <summary>
        ''' Every incoming part goes through Unbracket, so "[dbo]" and "dbo" are stored the same; a
        ''' Nothing part becomes an empty string.
        ''' </summary>
        Public Sub New(parts As IEnumerable(Of String), Optional location As Location = Nothing)
            _Parts = parts.Select(Function(p) Unbracket(p)).ToList
            _Location = location
        End Sub

        ''' <summary>
        ''' Splits "a.[b.c]" style text into its parts, honouring brackets and double quotes.
        ''' </summary>
        Public Shared Function Parse(text As String, Optional location As Location = Nothing) As Identifier
            If text Is Nothing Then Return Nothing
            Dim parts As New List(Of String)
            Dim sb As New System.Text.StringBuilder
            ' closing holds the quote character awaited, or Chr(0) outside brackets and quotes;
            ' while it is set, dots are copied instead of splitting, so "a.[b.c]" gives a and
            ' [b.c], which the constructor stores as b.c.
            Dim closing As Char = Nothing
            For Each c In text.Trim
                If closing <> Nothing Then
                    sb.Append(c)
                    If c = closing Then closing = Nothing
                ElseIf c = "["c Then
                    sb.Append(c) : closing = "]"c
                ElseIf c = """"c Then
                    sb.Append(c) : closing = """"c
                ElseIf c = "."c Then
                    parts.Add(sb.ToString.Trim) : sb.Clear()
                Else
                    sb.Append(c)
                End If
            Next
            ' The text after the last dot is always added, so a trailing dot gives an empty last
            ' part and "db..t" keeps an empty middle part.
            parts.Add(sb.ToString.Trim)
            Return New Identifier(parts, location)
        End Function

        Friend Shared Function Unbracket(p As String) As String
            If p Is Nothing Then Return String.Empty
            p = p.Trim
            ' Only one outer pair is stripped and the doubled closer inside is unescaped: "[a]]b]"
            ' becomes a]b.
            If p.Length >= 2 AndAlso p.StartsWith("[") AndAlso p.EndsWith("]") Then Return p.Substring(1, p.Length - 2).Replace("]]", "]")
            If p.Length >= 2 AndAlso p.StartsWith("""") AndAlso p.EndsWith("""") Then Return p.Substring(1, p.Length - 2).Replace("""""", """")
            Return p
        End Function

        Friend Shared Function Bracket(p As String) As String
            ' Empty or Nothing parts are returned unbracketed, which is why FullName writes
            ' [db]..[t]; otherwise ] is doubled, so a]b becomes [a]]b].
            If String.IsNullOrEmpty(p) Then Return p
            Return $"[{p.Replace("]", "]]")}]"
        End Function

        Public ReadOnly Property Parts As IList(Of String) Implements IIdentifier.Parts
            Get
                Return _Parts
            End Get
        End Property

        Private Function PartFromEnd(i As Integer) As String
            ' Counts from the end and returns Nothing when there are too few parts: for {dbo,
            ' Clientes}, Name is Clientes, Schema is dbo and Database is Nothing.
            Return If(_Parts.Count > i, _Parts(_Parts.Count - 1 - i), Nothing)
        End Function

        Public ReadOnly Property Name As String Implements IIdentifier.Name
            Get
                Return PartFromEnd(0)
            End Get
        End Property

        Public ReadOnly Property Schema As String Implements IIdentifier.Schema
            Get
                Return PartFromEnd(1)
            End Get
        End Property

        Public ReadOnly Property Database As String Implements IIdentifier.Database
            Get
                Return PartFromEnd(2)
            End Get
        End Property

        Public ReadOnly Property Server As String Implements IIdentifier.Server
            Get
                Return PartFromEnd(3)
            End Get
        End Property

        Public ReadOnly Property FullName As String Implements IIdentifier.FullName
            Get
                ' Empty middle parts stay empty, as in [db]..[table].
                Return String.Join(".", _Parts.Select(Function(p) Bracket(p)))
            End Get
        End Property

        Public ReadOnly Property AliasWithFullName As String Implements IIdentifier.AliasWithFullName
            Get
                Return $"{Name} ({FullName})"
            End Get
        End Property

        Public ReadOnly Property Location As Location Implements IIdentifier.Location

        ''' <summary>Set by the parser from the statement the name is read in; Table by default.</summary>
        Public Property Type As IdentifierType Implements IIdentifier.Type

        ''' <summary>A temporary table (#name) or a table variable (@name).</summary>
        Public ReadOnly Property IsTemporary As Boolean
            Get
                ' Looks only at the first character of the name; a missing name is not temporary.
                Return Name IsNot Nothing AndAlso (Name.StartsWith("#") OrElse Name.StartsWith("@"))
            End Get
        End Property

        Public Overrides Function ToString() As String
            Return FullName
        End Function

        Public Overrides Function Equals(obj As Object) As Boolean
            Dim other = TryCast(obj, IIdentifier)
            ' Equality is case-insensitive on FullName against any IIdentifier, so dbo.clientes
            ' equals [DBO].[Clientes] but not Clientes alone; Location and Type are ignored.
            Return other IsNot Nothing AndAlso String.Equals(FullName, other.FullName, StringComparison.OrdinalIgnoreCase)
        End Function

        Public Overrides Function GetHashCode() As Integer
            ' Hashes FullName with the same case-insensitive comparer as Equals, so equal
            ' identifiers land in the same dictionary bucket.
            Return StringComparer.OrdinalIgnoreCase.GetHashCode(FullName)
        End Function
    End Class
End Namespace
