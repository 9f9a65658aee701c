Imports System.IO
Imports System.Runtime.CompilerServices
Imports System.Xml
Imports System.Xml.Linq
Imports Sydadex.Sql

Public Module ExtensionesDeXElement

    'deberia estar en SQL libray


    <Extension()>
    Public Function EvaluateNode(cml As ICmlElement, Optional engine As EngineContext = Nothing) As XNode
        If engine Is Nothing Then
            engine = New EngineContext
        End If
        ' SingleOrDefault gives Nothing when evaluation produces no node and throws when it
        ' produces more than one.
        Return cml.GetCmlConverter(engine).Evaluate(engine).SingleOrDefault
    End Function


    <Extension()>
    Public Function Evaluate(cml As ICmlElement, Optional engine As EngineContext = Nothing) As XDocument
        Return ExtensionesDeXDocument.ToXDocument(EvaluateNode(cml, engine).Cast(Of XElement))
    End Function


    Private UriAttributeNames As New StringList({"href", "src", "action", "data-href"})

    ''' <summary>
    ''' Read once when the module is first used, from the description of CmlFileConverter.
    ''' </summary>
    Private FileLiteral As String = Sydadex.Sql.ExtensionesDeType.GetDescription(GetType(CmlFileConverter))


    <Extension()>
    Public Function IsClass(element As XElement, className As String) As Boolean
        If element.HasAttribute("class") Then
            ' Count is converted to Boolean, so any number of matching class tokens above zero
            ' gives True.
            Return (From s As String In element.AttributeInsenstive("class").Value.Split(" ") Where s.EsEquivalente(className)).Count
        End If
        Return False
    End Function


    <Extension()>
    Public Function [Is](element As XElement, name As String)
        Return LocalName(element).EsEquivalente(name)
    End Function


    <Extension()>
    Public Function IsForm(element As XElement) As Boolean
        Return element.Is("form")
    End Function


    <Extension()>
    Public Function IsDiv(element As XElement) As Boolean
        Return element.Is("div")
    End Function


    <Extension()>
    Public Function IsScript(element As XElement) As Boolean
        Return element.Is("script")
    End Function


    <Extension()>
    Public Function IsHtml(element As XElement) As Boolean
        Return LocalName(element).EsEquivalente("html")
    End Function


    <Extension()>
    Public Function IsId(element As XElement, id As String) As Boolean
        Dim idName As String = CommonAttributeNames.Id.AttributeName
        ' GetAttribute is read only after HasAttribute confirms the id exists.
        Return element.HasAttribute(CommonAttributeNames.Id) AndAlso element.GetAttribute(idName).EsEquivalente(id)
    End Function


    <Extension()>
    Public Sub SetId(element As XElement, id As String)
        element.AddAttribute(CommonAttributeNames.Id, id)
    End Sub


    ''' <summary>
    ''' Retorna el nombre local del elemento. Su efecto es quitar el namespace.
    ''' </summary>
    <Extension()>
    Public Function LocalName(element As XElement) As String
        Return element.Name.LocalName
    End Function


    ''' <summary>
    ''' Comparación ignorando mayúsculas
    ''' </summary>
    <Extension()>
    Public Function IsNamed(element As XElement, names As IEnumerable(Of [Enum])) As Boolean
        Return element.Name.Is(names.Select(Function(n) n.AttributeName))
    End Function


    ''' <summary>
    ''' Comparación ignorando mayúsculas
    ''' </summary>
    <Extension()>
    Public Function IsNamed(element As XElement, names As IEnumerable(Of String)) As Boolean
        Return element.Name.Is(names)
    End Function


    ''' <summary>
    ''' Comparación ignorando mayúsculas
    ''' </summary>
    <Extension()>
    Public Function IsNamed(element As XElement, name As String) As Boolean
        Return IsNamed(element, New String() {name})
    End Function


    'dame el html y los id deben estar sin comentarios nuevos <!--=$=
    <Extension>
    Public Function ReadInnerXml(element As XElement) As String
        Dim reader = element.CreateReader()
        ' MoveToContent places the reader on the element itself. ReadInnerXml then returns its
        ' content without the element's own start and end tags.
        reader.MoveToContent()
        Return reader.ReadInnerXml
    End Function

    ''' <summary>
    ''' Descendants is like Elements but recursive
    ''' </summary>
    <Extension()>
    Public Function DescendantsNamed(element As XContainer, named As XElement) As IEnumerable(Of XElement)
        Return DescendantsNamed(element, LocalName(named))
    End Function

    ''' <summary>
    ''' Descendants is like Elements but recursive
    ''' </summary>
    <Extension()>
    Public Function DescendantsNamed(element As XContainer, name As HtmlElementNames) As IEnumerable(Of XElement)
        Return DescendantsNamed(element, name.ToString)
    End Function

    ''' <summary>
    ''' Trae todo el árbol end-to-end
    ''' </summary>
    <Extension()>
    Public Sub Move(element As XElement, newParent As XElement)
        ' LINQ to XML copies an element that is added while it still has a parent. Removing it
        ' first makes Add move this same instance. Remove throws when the element has no parent,
        ' so this overload needs a parented element.
        element.Remove()
        newParent.Add(element)
    End Sub

    ''' <summary>
    ''' Trae todo el árbol end-to-end
    ''' </summary>
    <Extension()>
    Public Sub Move(element As IEnumerable(Of XElement), newParent As XElement)
        ' The snapshot is taken before any move. Otherwise moving nodes would change the tree a
        ' lazy source such as Descendants is still reading.
        element.ToList.ForEach(Sub(e) Move(e, newParent))
    End Sub


    ''' <summary>
    ''' Recursive lookup
    ''' </summary>
    <Extension()>
    Public Function DescendantsNamed(element As XContainer, names As IEnumerable(Of [Enum])) As IEnumerable(Of XElement)
        Return DescendantsNamed(element, names.AttributesNames)
    End Function

    ''' <summary>
    ''' Recursive lookup
    ''' </summary>
    <Extension()>
    Public Function DescendantsNamed(element As XContainer, names As IEnumerable(Of String)) As IEnumerable(Of XElement)
        ' Names are compared by local name only, so namespaces are ignored. The container itself
        ' is never included.
        Return element.DescendantNodes.OfType(Of XElement).Where(Function(i) i.IsNamed(names))
    End Function

    ''' <summary>
    ''' Recursive lookup <see cref="Descendants"/>
    ''' </summary>
    <Extension()>
    Public Function DescendantsNamed(element As XContainer, name As String) As IEnumerable(Of XElement)
        Return DescendantsNamed(element, New String() {name})
    End Function

    ''' <summary>
    ''' Solo permite una capa de recursividad, a diferencia con XD.Descendants que es recursivo
    ''' </summary>
    <Extension()>
    Public Function GetChild(element As XContainer, item As HtmlElementNames) As XElement
        Return element.GetChild(item.ToString)
    End Function


    ''' <summary>
    ''' Solo permite una capa de recursividad, a diferencia con XD.Descendants que es recursivo
    ''' </summary>
    <Extension()>
    Public Function GetChild(element As XContainer, name As String) As XElement
        ' Only direct children are searched. The first match is returned, or Nothing when there is
        ' none.
        Return element.Nodes.OfType(Of XElement).FirstOrDefault(Function(node) node.Name.Is(name))
    End Function


    <Extension()>
    Public Function [Is](xname As XName, names As IEnumerable(Of String)) As Boolean
        Dim nodeName As String = xname.LocalName
        Return names.Any(Function(name) name.EsEquivalente(nodeName))
    End Function


    <Extension()>
    Public Function [Is](xname As XName, name As String) As Boolean
        Return xname.LocalName.EsEquivalente(name)
    End Function


    ''' <summary>Hace un hash del value</summary>
    ''' <remarks>
    ''' El nombre es
    ''' nombreSinExtensión--campoMD5.extensión
    ''' Ejemplo: candy-bins.jpg --> candy-bins--b73024.jpg
    ''' </remarks>
    <Extension()>
    Public Sub MaterializeName(element As XAttribute, baseUri As String)
        MaterializeName(element, baseUri.ToUri)
    End Sub


    ''' <summary>Hace un hash del value</summary>
    ''' <remarks>
    ''' El nombre es
    ''' nombreSinExtensión--campoMD5.extensión
    ''' Ejemplo: candy-bins.jpg --> candy-bins--b73024.jpg
    ''' </remarks>
    <Extension()>
    Public Sub MaterializeName(element As XAttribute, baseUri As Uri)
        ' ToUri may give Nothing here, and the null-conditional then leaves query as Nothing. In
        ' that case, as with an empty query, the attribute is left unchanged.
        Dim valueUri As Uri = element.Value.ToUri
        Dim query As String = valueUri?.GetQueryPart

        If query.NotIsNullOrEmpty Then
            Dim hash As String = query.MD5.Left(6).ToLowerInvariant
            Dim value As String
            ' The new name takes the file name and extension from baseUri, not from the
            ' attribute's own value. Only the query string feeds the six-character hash.
            value = $"{baseUri.GetFileNameWithoutExtension}--{hash}{baseUri.GetExtension}"
            element.Value = value
        End If
    End Sub


    ''' <summary>Tells if an attribute with a Name.LocalName = attributeName and a string value is Urllike</summary>
    ''' <param name="attributeName"><c>e.AttributeName</c> allows to get one regardless of upper/lower</param>
    ''' <param name="value">value.ToString, e.Value</param>
    <Extension()>
    Public Function IsUriAttribute(e As XElement, attributeName As String, value As String) As Boolean
        value = value.EmptyIfNull
        If UriAttributeNames.Contains(attributeName) Then
            ' These exclusions are checked before any element and attribute pair, so a "#",
            ' "data:" or "mailto:" value never counts as a uri. StartsWith here is case-sensitive,
            ' so "DATA:" is not excluded.
            If value.StartsWith("data:") then return false
            if value.StartsWith("mailto:") then return false
            if value.StartsWith("#") then return false
            ' href, src and action count only on these element pairs. For example, src on an
            ' iframe returns False. data-href counts on any element.
            If LocalName(e).EsEquivalente("link") And attributeName.EsEquivalente("href") Then Return True
            If LocalName(e).EsEquivalente("img") And attributeName.EsEquivalente("src") Then Return True
            If LocalName(e).EsEquivalente("a") And attributeName.EsEquivalente("href") Then Return True
            If LocalName(e).EsEquivalente("form") And attributeName.EsEquivalente("action") Then Return True
            If LocalName(e).EsEquivalente("script") And attributeName.EsEquivalente("src") Then Return True
            If attributeName.EsEquivalente("data-href") Then return true
        End If
        return false
    End Function


    ''' <summary>Tells if an attribute is a url like</summary>
    <Extension()>
    Public Function IsUriAttribute(e As XAttribute) As Boolean
        Return IsUriAttribute(e.Parent, e.Name.LocalName, e.Value)
    End Function


    ''' <summary>Tells if an attribute is an internal url .i.e anchor</summary>
    <Extension()>
    Public Function IsInternalUriAttribute(e As XAttribute) As Boolean
        ' The element is not checked here, only the attribute name and the leading "#". This is
        ' the counterpart of the "#" exclusion in IsUriAttribute.
        Return UriAttributeNames.Contains(e.Name.LocalName) AndAlso e.Value.StartsWith("#")
    End Function


    ''' <summary>Gets all the attributes that have a uri value .i.e href or src</summary>
    <Extension()>
    Public Function UriAttributes(xdoc As XDocument) As IEnumerable(Of XAttribute)
        Return UriAttributes(xdoc.Root)
    End Function


    ''' <summary>Gets the uri in all the attributes that have a uri value .i.e href or src</summary>
    <Extension()>
    Public Function Uris(xdoc As XDocument) As IEnumerable(Of Uri)
        Return UriAttributes(xdoc).Select(Function(u) u.Value.ToUri)
    End Function


    <Extension()>
    Public Function RelativeUris(xdoc As XDocument) As IEnumerable(Of Uri)
        Return Uris(xdoc).Where(Function(u) Not u.IsAbsolute)
    End Function


    <Extension()>
    Public Function InternalAnchors(xdoc As XDocument) As IEnumerable(Of String)
        ' Each id is listed once, and the list is built eagerly at call time.
        Return xdoc.Descendants.Where(Function(d) d.HasAttribute("id")).Select(Function(d) d.GetAttribute("id")).Distinct.ToList
    End Function


    ''' <summary>
    ''' Va subiendo en los ancestros hasta encontrar un único elemento. Si no encuentra ninguno o hay más de uno retorna Nothing
    ''' </summary>
    ''' <param name="selector">Solo debe incluir un id o una clase num0-9 a z \-_.#</param>
    <Extension()>
    Public Function FindCssElementMovingUp(node As XElement, selector As String) As XElement
        ' The search goes up one parent at a time only while nothing matches. As soon as more than
        ' one element matches, it stops and returns Nothing without trying higher ancestors.
        ' Because matching looks only below the current node, the node itself is never a result.
        While node IsNot Nothing
            Dim results = SelectWithCss(node, selector).ToList
            If (results.Count = 0) Then
                node = node.Parent
            ElseIf results.Count = 1 Then
                Return results.Single
            Else
                Exit While
            End If
        End While
        Return Nothing
    End Function


    ''' <param name="path">Solo debe incluir un id o una clase num0-9 a z \-_.#</param>
    ''' <exception cref="NotImplementedException">CssSelectorAbsentOrBadlyDefined</exception>
    <Extension()>
    Public Function SelectWithCss(node As XElement, path As String) As IEnumerable(Of XElement)
        ' Each comma-separated alternative is matched on its own. Distinct drops elements found by
        ' more than one alternative. ToList runs the whole match at call time, so a badly formed
        ' selector throws here rather than during later enumeration.
        Return path.Split(",").Select(Function(part) part.Trim).SelectMany(Function(part) node.SelectWithCss(part.Split(" "))).Distinct.ToList
    End Function


    <Extension()>
    Private Function SelectWithCss(node As XElement, segments As IEnumerable(Of String)) As IEnumerable(Of XElement)
        ' Segments are applied left to right as descendant steps, so "div span" finds span
        ' elements anywhere under any div below the node. Split(" ") keeps empty entries, so two
        ' spaces in a row produce an empty segment and reach the throw below.
        If segments.Count = 0 Then
            Return {node}
        ElseIf segments.Count > 1 Then
            Return node.SelectWithCss({segments.First}).SelectMany(Function(n) n.SelectWithCss(segments.Skip(1)))
        Else
            ' The segment is lowercased, and the tag test lowercases the element's local name too,
            ' so tag matching ignores case.
            Dim segment As String = segments.Single.ToLower.Trim
            If segment = String.Empty Then Throw New NotImplementedException(Language.Literals.CssSelectorAbsentOrBadlyDefined)
            Dim tag As String = Nothing, name As String = Nothing, id As String = Nothing
            If segment.Contains(".") AndAlso segment.Contains("#") Then
                Throw New NotImplementedException()
            ElseIf segment.Contains(".") Then
                ' With several dots only the first part is used as the tag and only the last part
                ' as the class. For "div.a.b", tag is "div" and class is "b".
                tag = segment.Split(".").First
                name = segment.Split(".").Last
            ElseIf segment.Contains("#") Then
                tag = segment.Split("#").First
                id = segment.Split("#").Last
            Else
                tag = segment
            End If
            ' Descendants never includes the node itself, so a selector cannot match the starting
            ' element. An empty tag, as in ".x" or "#y", accepts any element name.
            Dim children = node.Descendants.Where(Function(n) tag = "" OrElse n.Name.LocalName.ToLower = tag)
            If name IsNot Nothing Then
                Return children.Where(Function(n) n.IsClass(name))
            ElseIf id IsNot Nothing Then
                Return children.Where(Function(n) n.IsId(id))
            Else
                Return children
            End If
        End If
    End Function


    <Extension()>
    Public Function IsComponent(xml As XElement, engine As EngineContext)
        Return engine.CurrentComponents.GetIfExists(xml.LocalName) IsNot Nothing
    End Function


    ''' <summary>This marks the beginning of a cml file in the storage</summary>
    <Extension()>
    Public Function IsFileNode(node As XNode) As Boolean
        ' The type test runs first, so only elements reach the Cast and the name comparison.
        Return TypeOf node Is XElement AndAlso LocalName(node.Cast(Of XElement)).EsEquivalente(FileLiteral)
    End Function


    ''' <summary>este beta se model del XAttribute.Remove</summary>
    <Extension()>
    Public Sub RemoveAttributeIfExists(elements As IEnumerable(Of XElement), name As [Enum])
        elements.RemoveAttributeIfExists(name.AttributeName)
    End Sub


    ''' <summary>este beta se model del XAttribute.Remove</summary>
    <Extension()>
    Public Sub RemoveAttributeIfExists(element As XElement, name As [Enum])
        element.RemoveAttributeIfExists(name.AttributeName)
    End Sub


    ''' <summary>este beta se model del XElement.Remove</summary>
    <Extension()>
    Public Sub RemoveFromParent(element As IEnumerable(Of XElement))
        For Each e In element
            e.RemoveFromParent
        Next
    End Sub


    <Extension()>
    Public Function IsTemplateMark(node As XElement) As Boolean
        Return node.IsScript AndAlso node.HasAttribute(InternalAttributeNames.ComponentName)
    End Function


    <Extension()>
    Public Function IsKnockoutView(node As XElement) As Boolean
        Return node.IsDiv AndAlso node.HasAttribute(InternalAttributeNames.KnockoutJS)
    End Function


    ''' <summary>este beta se model del XElement.Remove</summary>
    <Extension()>
    Public Sub RemoveFromParent(element As XElement)
        ' Guarding on Parent avoids the exception Remove throws for an element without a parent,
        ' so calling this twice is harmless.
        If element.Parent IsNot Nothing Then element.Remove()
    End Sub


    ''' <summary>este beta se model del XAttribute.Remove</summary>
    <Extension()>
    Public Sub RemoveAttributeIfExists(element As XElement, name As String)
        Dim attr As XAttribute = element.GetAttributeByName(name)
        If attr IsNot Nothing Then attr.Remove()
    End Sub


    ''' <summary>este beta se model del XAttribute.Remove</summary>
    <Extension()>
    Public Sub RemoveAttributeIfExists(elements As IEnumerable(Of XElement), name As String)
        For Each element In elements
            element.RemoveAttributeIfExists(name)
        Next
    End Sub


    <Extension()>
    Public Function MeAndDescendants(element As XElement) As IEnumerable(Of XElement)
        ' The element comes first, followed by its descendants in document order. Union would drop
        ' duplicates, but none arise here.
        Return {element}.Union(element.Descendants)
    End Function


    ''' <summary>Gets all the attributes that have a uri value .i.e href or src</summary>
    <Extension()>
    Public Iterator Function UriAttributes(e As XElement) As IEnumerable(Of XAttribute)
        ' Yields depth first: an element's own attributes come before those of its children, in
        ' document order. Results are produced lazily, so the tree is read while the caller
        ' enumerates.
        For Each attribute In e.Attributes
            If attribute.IsUriAttribute Then
                Yield attribute
            End If
        Next
        For Each child In e.Elements
            For Each childAttribute In UriAttributes(child)
                Yield childAttribute
            Next
        Next
    End Function


    ''' <summary>Gets all the attributes that are an internal url .i.e anchor</summary>
    <Extension()>
    Public Iterator Function InternalUriAttributes(e As XElement) As IEnumerable(Of XAttribute)
        For Each attribute In e.Attributes
            If attribute.IsInternalUriAttribute Then
                Yield attribute
            End If
        Next
        For Each child In e.Elements
            For Each childAttribute In InternalUriAttributes(child)
                Yield childAttribute
            Next
        Next
    End Function

    ''' <summary>
    ''' The value of the attribute of that name, or Nothing when the element does not have it.
    ''' </summary>
    ''' <summary>
    ''' The first element below this one (at any depth) with that local name, or Nothing.
    ''' </summary>
    <Runtime.CompilerServices.Extension()>
    Public Function GetDescendant(element As XElement, name As String) As XElement
        Return element?.Descendants().FirstOrDefault(Function(e) e.Name.LocalName = name)
    End Function

    <Runtime.CompilerServices.Extension()>
    Public Function GetAttribute(element As XElement, name As String) As String
        Return element?.Attribute(name)?.Value
    End Function

End Module
