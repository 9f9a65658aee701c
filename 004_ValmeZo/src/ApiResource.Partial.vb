' Models one node in a tree of API routes. The slash-separated Path becomes Parts, where a segment
' such as ":id#Integer" is a variable named id with an optional type after "#". Initialize must
' run on the root before any parent-dependent member is used, because it sets each child's Parent
' recursively. AllParts joins ancestor segments with this node's own segments, and Match, Pattern
' and GetVariables all build on it. A request path is checked with Match, then turned into SQL
' variables by GetVariables.
Imports System.Net.Http
Imports Sydadex.Sql

Public Class [ApiResource]
    Implements IApiResource
    Public ReadOnly Property [Parts] As New List(Of String)

    Public Property [Path] As String Implements [IApiResource].Path
        Get
            Return _Path
        End Get
        Set(value As String)
            ' Parts is read-only but is refilled in place on every assignment, so it always
            ' mirrors the latest Path.
            _Path = value.TrimSlashes.TrimAllWhitespace
            Parts.Clear()
            If Not [Path].IsNullOrEmpty Then Parts.AddRange(_Path.Split("/"))
        End Set
    End Property
    Dim _Path As String

    Public Property [Description] As String Implements [IApiResource].Description

    Public Property [DefaultValue] As String Implements [IApiResource].DefaultValue

    Public Property [AllowGET] As Boolean Implements [IApiResource].AllowGET

    Public Property [AllowPOST] As Boolean Implements [IApiResource].AllowPOST

    Public Property [PostToParent] As Boolean Implements [IApiResource].PostToParent

    Public Property [AllowPUT] As Boolean Implements [IApiResource].AllowPUT

    Public Property [AllowDELETE] As Boolean Implements [IApiResource].AllowDELETE

    Public Property [Items] As IEnumerable(Of IApiResource) Implements [IApiResource].Items

    Public Property [Authorizations] As IEnumerable(Of IAuthorization) Implements [IApiResource].Authorizations

    Public Property [Table] As String Implements [IApiResource].Table

    Public Property [Data] As IApiData Implements [IApiResource].Data

    ''' <summary>
    ''' Returns the names of all the Variables
    ''' </summary>
    Public Function AllVariables(met As HttpMethod) As IEnumerable(Of String)
        ' Ancestor segments are included; literal segments give Nothing and are dropped by
        ' SkipNulls.
        Return AllParts(met).Select(Function(part) GetVariableName(part)).SkipNulls
    End Function
    Public ReadOnly Property Variables As IEnumerable(Of String)
        Get
            ' Unlike AllVariables, only this node's own segments are used.
            Return Parts.Select(Function(part) GetVariableName(part)).SkipNulls
        End Get
    End Property
    ''' <summary>
    ''' Retursn TRUE if the parts in path match this resource, returns false otherwise
    ''' </summary>
    Friend Function Match(path As IEnumerable(Of String), method As HttpMethod) As Boolean
        Dim _Parts = AllParts(method)
        ' Segment counts must agree exactly, so a longer or shorter request never matches.
        If path.Count <> _Parts.Count Then Return False
        For Each i As Integer In _Parts.Count.Range(0)
            Dim thisPart = _Parts.ElementAt(i)
            ' Variable segments accept any value; only literal segments are compared.
            If GetVariableName(thisPart) Is Nothing Then
                Dim otherPart = path.ElementAt(i)
                If thisPart <> otherPart Then
                    ' A segment that differs textually can still match through EsEquivalente.
                    If Not thisPart.EsEquivalente(otherPart) Then Return False
                End If
            End If
        Next
        Return True
    End Function
    ''' <summary>
    ''' Returns ALL the [Items] in [Me] and every descendant of [Me]
    ''' </summary>
    Public Function AllItems() As IEnumerable(Of IApiResource)
        Return Items.AllRecursive(Function(i As IApiResource) i.Items)
    End Function
    Public Function AllParts(method As HttpMethod) As List(Of String)
        ' With PostToParent, a POST drops the last segment, so parts {"users", ":id"} match as
        ' just {"users"}.
        If method = HttpMethod.Post And PostToParent Then
            Return AllButLast(AllParts()).ToList
        Else
            Return AllParts()
        End If
    End Function
    Public Function AllParts() As List(Of String)
        ' Recursion through Parent puts the root's segments first; a root contributes an empty
        ' list.
        Return (Parent?.AllParts).EmptyIfNull.Concat(Parts).ToList
    End Function

    Public Function ParentResources() As IEnumerable(Of ApiResource)
        ' Yields the chain root-first, ending with this resource.
        If Parent Is Nothing Then Return {Me}
        Return Parent.ParentResources.ConcatOne(Me)
    End Function

    Public Property [Parent] As ApiResource

    Public Sub Initialize()
        ' Each item is cast to ApiResource, then linked to its parent before its own children are
        ' processed.
        For Each i As ApiResource In Items.EmptyIfNull
            i.Parent = Me
            i.Initialize()
        Next
    End Sub


    Public ReadOnly Property FullPath As String Implements [IApiResource].FullPath
        Get
            Dim pathParts As New List(Of String)
            For Each part In [Parts]
                Dim variableName = GetVariableName(part)
                If variableName Is Nothing Then
                    pathParts.Add(part)
                Else
                    ' Any "#type" suffix is dropped, so ":id#Integer" appears as ":id".
                    pathParts.Add($":{variableName}")
                End If
            Next
            Dim selfpath = pathParts.Join("/")
            If [Parent] Is Nothing Then Return selfpath
            ' Trimming slashes covers an empty self path, so no stray separator is left.
            Return $"{[Parent].FullPath}/{selfpath}".TrimSlashes
        End Get
    End Property

    Public ReadOnly Property [SamplePath] As String Implements [IApiResource].SamplePath
        Get
            Dim sampleDictionary = ApiService.SampleDictionary
            Dim pathParts As New List(Of String)
            For Each part In [Parts].EmptyIfNull
                Dim variableName = GetVariableName(part)
                If variableName Is Nothing Then
                    pathParts.Add(part)
                ElseIf sampleDictionary.ContainsKey(variableName) Then
                    pathParts.Add(sampleDictionary(variableName))
                Else
                    pathParts.Add($":{variableName}")
                End If
            Next
            Dim selfpath = pathParts.Join("/")
            If [Parent] Is Nothing Then Return selfpath
            Return $"{[Parent].SamplePath}/{selfpath}".TrimSlashes
        End Get
    End Property
    Public Function Pattern() As String
        Return Pattern(HttpMethod.Get)
    End Function
    Public Function Pattern(method As HttpMethod) As String
        Dim pathParts As New List(Of String)
        For Each part In AllParts(method)
            Dim variableName = GetVariableName(part)
            If variableName Is Nothing Then
                pathParts.Add(part)
            Else
                ' For example, parent {"users"} and own {":id#Integer"} give "users/{id}".
                pathParts.Add("{" & variableName & "}")
            End If
        Next
        Return pathParts.Join("/")
    End Function

    Public Shared Function GetVariableName(part As String) As String
        If part.StartsWith(":") Then
            ' ":id#Integer" yields "id"; a ":" segment with no "#" yields the whole name.
            Return part.Substring(1).Split("#").First
        Else
            Return Nothing
        End If
    End Function
    Public Shared Function GetVariableType(part As String) As ScalarDataType
        ' A type is read only when there is exactly one "#"; otherwise, or if ToEnum cannot parse
        ' it, String is used.
        If part.StartsWith(":") AndAlso part.Split("#").Count = 2 Then
            Return part.Split("#").Last.ToEnum(Of ScalarDataType)(ScalarDataType.String)
        Else
            Return ScalarDataType.String
        End If
    End Function
    ''' <summary>
    ''' Esta es la lista de variables que se desprende de [Path] y del [Verb] que se está ejecutando.
    ''' </summary>
    Public Iterator Function [GetVariables](path As String, method As HttpMethod) As IEnumerable(Of ISqlVariable)
        Dim path_ordered = [AllParts](method)
        Dim _values As List(Of String) = ExtensionesDeString.GetUrlParts(path).ToList
        ' Indices run from last to first, so variables are yielded in reverse path order.
        For Each i In path_ordered.Count.Range(0).Reverse
            Dim thisPart = path_ordered.ElementAt(i)
            Dim variableName = GetVariableName(thisPart)
            If variableName Is Nothing Then Continue For
            ' The value is taken from the URL segment at the same index, so the URL must have at
            ' least as many segments as the pattern, which holds after a successful Match.
            Dim variableValue = _values.ElementAt(i).ToExpression(GetVariableType(thisPart))
            Yield New SqlVariable With {
                .Name = variableName,
                .Expression = variableValue
            }
        Next
    End Function

    Public ReadOnly Iterator Property [AllowedMethods] As IEnumerable(Of HttpMethod) Implements [IApiResource].AllowedMethods
        Get
            ' Methods are yielded in the fixed order GET, POST, PUT, DELETE.
            If AllowGET Then Yield HttpMethod.Get
            If AllowPOST Then Yield HttpMethod.Post
            If AllowPUT Then Yield HttpMethod.Put
            If AllowDELETE Then Yield HttpMethod.Delete
        End Get
    End Property


    Public Iterator Function [AllDatas]() As IEnumerable(Of ApiData)
        For Each i In [Data].AllItems
            Yield i
        Next
    End Function
End Class
