' Extension methods for building, querying, serializing and signing LINQ to XML documents, mostly
' HTML pages. Builder methods such as AddElement, AddAttribute, AddClass and AddStyle create or
' merge nodes and return a node so calls can be chained. Path lookups (Get, TryGet, TryGetValue)
' walk slash-separated segments from the root. Serializers (ToXml, ToHtmlResponseMessage,
' ToStringContent) clear the doctype internal subset, and the HTML and XML-string paths first run
' FixScripts, before producing text or HTTP content. SignXML and IsSigned convert to XmlDocument
' and use an enveloped XML-DSig signature over the whole document.
Imports System.IO
Imports System.Net.Http
Imports System.Runtime.CompilerServices
Imports System.Security.Cryptography
Imports System.Security.Cryptography.Xml
Imports System.Text
Imports System.Xml
Imports System.Xml.Linq
Imports ValmeZo.Language
Imports Sydadex.Sql

Public Module ExtensionesDeXDocument

    ''' <summary>
    ''' Tag names that InitNotEmptyTag forces to serialize with an explicit closing tag instead of
    ''' the self-closing form.
    ''' </summary>
    Private DicNonEmptyTags As New StringList(New String() {"script", "form", "label", "span", "div", "h1", "h2", "h3", "h4", "h5", "h6", "td", "tr", "p", "i", "b"})

    <Extension>
    Sub SetSchemaLocation(xdoc As XDocument, uriSchema As Uri)
        Dim xsi As XNamespace = "http://www.w3.org/2001/XMLSchema-instance"
        ' Declares the xsi prefix on the root; calling this twice on the same root adds a
        ' duplicate attribute, which LINQ to XML rejects.
        xdoc.Root.Add(New XAttribute(XNamespace.Xmlns + "xsi", xsi.NamespaceName))
        xdoc.Root.Add(New XAttribute(xsi + "noNamespaceSchemaLocation", uriSchema.AbsoluteUri))
    End Sub

    <Extension>
    Function Body(xdoc As XDocument) As XElement
        ' Searches all descendants of the root, so a page with more than one body element makes
        ' SingleOrDefault throw.
        Return xdoc.Root.DescendantsNamed("body").SingleOrDefault
    End Function

    <Extension>
    Function AddElement(xdoc As XDocument, nuevo As XElement) As XElement
        xdoc.Add(nuevo)
        Return nuevo
    End Function

    <Extension>
    Function AddElement(xdoc As XContainer, nuevo As String) As XElement
        ' Resolves to the XContainer/XElement overload below, so a skipDiv class cannot apply here
        ' because the new element has no attributes.
        Return AddElement(xdoc, New XElement(nuevo))
    End Function

    <Extension>
    Function AddStylesheet(head As XElement, url As Uri) As XElement
        Dim link As XElement = head.AddElement("link")
        link.AddAttribute("href", url.ToString)
        link.AddAttribute("rel", "stylesheet")
        Return link
    End Function

    <Extension>
    Function AddScript(head As XElement, url As Uri) As XElement
        Dim script As XElement = head.AddElement("script")
        script.AddAttribute("src", url.ToString)
        script.InitNotEmptyTag
        Return script
    End Function

    <Extension>
    Function CopyAttributes(item As XElement, attributes As IEnumerable(Of XAttribute)) As XElement
        ' A null attribute sequence is treated as empty, and only local names are copied, so
        ' namespace prefixes on the source attributes are dropped.
        For Each attr As XAttribute In attributes.EmptyIfNull
            item.AddAttribute(attr.Name.LocalName, attr.Value)
        Next
        Return item
    End Function

    ''' <summary>
    ''' Agrega un elemento del document con el namespace especificado
    ''' </summary>
    <Extension>
    Function AddElement(element As XContainer, nuevo As XElement, ns As XNamespace) As XElement

        ' Only childless elements are supported; the copy is rebuilt in the given namespace, so an
        ' element with child elements throws instead of being partly copied.
        If nuevo Is Nothing Then Return Nothing
        If Not nuevo.Elements.EmptyIfNull.IsEmpty Then
            Throw New NotImplementedException
        Else

            Dim element2 As New XElement(ns + nuevo.Name.LocalName)
            element2.CopyAttributes(nuevo.Attributes)
            element.Add(element2)
            Return element2

        End If
    End Function

    ''' <summary>
    ''' Agrega un elemento del document
    ''' </summary>
    <Extension>
    Function AddElement(element As XContainer, nuevo As XElement) As XElement

        ' A null element is ignored and Nothing is returned, so chained calls must allow for that.
        If nuevo IsNot Nothing Then

            ' A div marked skipDiv acts only as a wrapper: its children and data- attributes move
            ' to the container and the div itself is never attached.
            If nuevo.LocalName = "div" AndAlso nuevo.IsClass("skipDiv") Then
                ' ToList snapshots the children because Remove changes the collection being
                ' enumerated; each child goes back through AddElement, so nested skipDiv wrappers
                ' unwrap too.
                For Each item As XElement In nuevo.Elements.ToList
                    item.Remove()
                    element.AddElement(item)
                Next
                ' Only attributes whose name starts with data- are moved; class and any other
                ' attributes of the wrapper are discarded with it.
                For Each attr As XAttribute In nuevo.Attributes.ToList
                    If attr.Name.ToString.StartsWith("data-") Then
                        attr.Remove()
                        element.Add(attr)
                    End If
                Next
            Else
                element.Add(nuevo)
            End If

        End If

        ' For a skipDiv the returned element is the detached, now empty wrapper, not a node in the
        ' tree.
        Return nuevo

    End Function

    <Extension>
    Function AddElement(element As XContainer, nuevo As XName) As XElement
        Return AddElement(element, New XElement(nuevo))
    End Function

    <Extension>
    Public Function AddText(element As XElement, texto As String) As XElement
        If texto IsNot Nothing Then
            ' The text is HTML-encoded here and then written as XRaw so the serializer does not
            ' escape it a second time.
            element.Add(New XRaw(texto.HtmlEncode))
        End If
        Return element
    End Function

    <Extension>
    Public Function AddScript(element As XElement, code As String) As XScript
        Dim item As New XScript(code)
        element.Add(item)
        Return item
    End Function

    ''' <summary>
    ''' Agrega un elemento al document, Acepta un array separado por espacios, para crear jerarquías
    ''' </summary>
    <Extension>
    Function AddElement(ByVal element As XElement, ByVal name As String) As XElement
        ' Starts from the given element so each new tag nests inside the previous one; with an
        ' empty name the element itself is returned unchanged.
        Dim item = element
        If Not name.IsNullOrEmpty Then
            Dim ns As XNamespace = element.Name.Namespace
            ' Each space-separated token is one nesting level, e.g. "div.row span" creates a div
            ' with class row and a span inside it, and the span is returned.
            Dim clases = name.Split(" ")
            For Each clase In clases
                ' Every new tag uses the namespace of the starting element, which keeps XHTML
                ' children in the XHTML namespace.
                Dim nombreTag As String = clase.Split(".").First
                item = AddElement(item, New XElement(ns + nombreTag))
                ' Only the text after the last dot becomes a class, so "div.a.b" yields a div with
                ' class b.
                If clase.Contains(".") Then AddClass(item, clase.Split(".").Last)
            Next
        End If
        Return item
    End Function

    <Extension>
    Function AddElementIfNotNull(element As XElement, name As String, content As Object) As XElement
        If content IsNot Nothing Then
            Return element.AddElement(New XElement(name, content))
        Else
            Return Nothing
        End If
    End Function

    <Extension>
    Function AddElement(element As XElement, name As String, content As Object) As XElement
        Return element.AddElement(New XElement(name, content))
    End Function

    <Extension>
    Function AttributesNames(names As IEnumerable(Of [Enum])) As IEnumerable(Of String)
        Return (From e As [Enum] In names Select AttributeName(e)).ToList
    End Function

    <Extension>
    Function AttributeName(name As [Enum]) As String
        ' The enum's Description attribute wins when present; otherwise the member name is used.
        Dim nombreAtributo As String = name.DescriptionAttribute
        If nombreAtributo.IsNullOrEmpty Then nombreAtributo = name.ToString
        Return nombreAtributo
    End Function

    <Extension>
    Function AddAttribute(element As XElement, name As [Enum]) As XElement
        ' Produces a boolean-style HTML attribute whose value equals its name, e.g.
        ' disabled="disabled".
        Return element.AddAttribute(name.AttributeName, name.AttributeName)
    End Function

    <Extension>
    Function AddAttribute(element As XElement, name As [Enum], value As Object) As XElement
        Return element.AddAttribute(name.AttributeName, value)
    End Function

    <Extension>
    Function AddAttributeIfNotNull(element As XElement, name As String, value As Object) As XElement
        If value IsNot Nothing Then
            Return element.AddAttribute(name, value)
        Else
            Return element
        End If
    End Function

    ''' <summary>
    ''' Agrega un atributo a un XElemento
    ''' </summary>
    <Extension>
    Function AddAttribute(element As XElement, name As String, value As Object) As XElement
        ' A null value leaves any existing attribute untouched rather than removing it.
        If value IsNot Nothing Then
            Dim att As New XAttribute(name, value)
            ' XElement rejects two attributes with the same name, so the old one is removed before
            ' the new one is added.
            element.RemoveAttributeIfExists(name)
            element.Add(att)
        End If
        Return element
    End Function

    <Extension>
    Function HasAttribute(element As XNode, name As String) As Boolean
        Return TypeOf element Is XElement AndAlso element.Cast(Of XElement).HasAttribute(name)
    End Function

    <Extension>
    Function HasAttribute(element As XElement, name As InternalAttributeNames) As Boolean
        Return element.AttributeInsenstive(AttributeName(name)) IsNot Nothing
    End Function

    <Extension>
    Function HasAttribute(element As XElement, name As CommonAttributeNames) As Boolean
        Return element.AttributeInsenstive(AttributeName(name)) IsNot Nothing
    End Function

    <Extension>
    Function HasAttribute(element As XElement, name As String) As Boolean
        Return element.AttributeInsenstive(name) IsNot Nothing
    End Function

    <Extension>
    Function GetAttributeByName(element As XElement, name As String) As XAttribute
        Return element.AttributeInsenstive(name)
    End Function

    <Extension>
    Function AttributeInsenstive(element As XElement, name As String) As XAttribute
        ' Matching uses EsEquivalente on the local name only, ignoring the namespace; when several
        ' match, the first in document order is returned.
        Return (From att As XAttribute In element.Attributes Where att.Name.LocalName.EsEquivalente(name)).FirstOrDefault
    End Function

    ''' <summary>
    ''' Retorna el value del atributo solicitado, o Nothing si no existe.
    ''' </summary>
    <Extension>
    Function GetAttributeValue(element As XElement, name As [Enum]) As String
        Return GetAttributeValue(element, AttributeName(name))
    End Function

    <Extension>
    Function GetAttributeValue(element As XElement, name As String) As String
        ' Returns Nothing when the attribute is absent, because of the null-conditional access.
        Return element.AttributeInsenstive(name)?.Value
    End Function

    <Extension>
    Function GetChildValue(element As XElement, name As String) As String
        Return element.GetChild(name)?.Value
    End Function

    ''' <summary>
    ''' Obtiene el value un elemento en base a su nombre
    ''' </summary>
    <Extension>
    Function AttributeValue(element As XElement, name As CommonAttributeNames) As String
        Return element.GetAttributeValue(AttributeName(name))
    End Function

    <Extension>
    Function AttributeValue(Of TEnum)(element As XElement, name As CommonAttributeNames) As TEnum
        ' An absent attribute yields Nothing, which becomes the default value of TEnum.
        Return element.AttributeValue(name)?.ToEnum(GetType(TEnum))
    End Function

    <Extension>
    Function AddClass(element As XElement, value As String) As XElement
        ' Uses And, not AndAlso, so both conditions are evaluated; a null element returns Nothing.
        If Not value.IsNullOrEmpty And element IsNot Nothing Then
            Dim ClassAttribute As XAttribute = element.Attribute("class")
            If ClassAttribute Is Nothing Then
                element.AddAttribute("class", value)
            Else
                ' IsClass prevents the same class from being appended twice; classes are joined
                ' with one space.
                If Not element.IsClass(value) Then
                    ClassAttribute.Value &= " " & value
                End If
            End If
        End If
        Return element
    End Function

    ''' <summary>
    ''' Si la propiedad estyle ya existe, la sobre escribe
    ''' </summary>
    <Extension>
    Function AddStyle(element As XElement, style As String) As XElement
        ' The merge keeps the last value given for each property, so new declarations override
        ' existing ones.
        If element IsNot Nothing And style IsNot Nothing Then

            Dim ClassAttribute As XAttribute = element.Attribute("style")
            If ClassAttribute Is Nothing Then
                element.AddAttribute("style", style)
            Else
                ' Old and new declarations are joined in order, e.g. existing
                ' "color:red;width:1px" plus "color:blue" gives color:red, width:1px, color:blue.
                Dim partes As IEnumerable(Of String) = ClassAttribute.Value.Split(";").Concat(style.Split(";"))
                Dim propiedades As New List(Of String)
                Dim items As New List(Of String)
                ' Walking backwards keeps only the last occurrence of each property name, taken as
                ' written before the colon; in the example color:blue and width:1px are kept and
                ' color:red is dropped.
                For Each item As String In partes.Reverse
                    If Not item.IsNullOrEmpty Then
                        Dim propiedad As String = item.Split(":").First
                        If Not propiedades.Contains(propiedad) Then
                            propiedades.Add(propiedad)
                            items.Add(item & ";")
                        End If
                    End If
                Next
                ' Restoring the original order gives "width:1px;color:blue;" for the example, each
                ' declaration ending with a semicolon.
                items.Reverse()
                ClassAttribute.Value = String.Concat(items)
            End If

        End If
        Return element
    End Function

    <Extension>
    Public Function ToXDocument(element As XElement) As XDocument
        If element.Name.LocalName.EsIgualA("html") Then
            ' A doctype with all identifiers null serializes as the HTML5 declaration <!DOCTYPE
            ' html>.
            Dim dt As New XDocumentType("html", Nothing, Nothing, Nothing)
            dt.InternalSubset = Nothing ' desactiva las entidades, necesario porque convierte los &nbsp; en & y genera problemas
            Return New XDocument(dt, element)
        Else
            Return New XDocument(element)
        End If
    End Function

    <Extension>
    Function ToXmlDocument(xdoc As XDocument) As XmlDocument
        Dim doc As New XmlDocument
        ' The reader is disposed after loading, and the XmlDocument is returned from inside the
        ' Using block.
        Using w As XmlReader = xdoc.CreateReader
            doc.Load(w)
            Return doc
        End Using
    End Function

    <Extension>
    Function ToXml(xdoc As XDocument) As String
        ' FixScripts is applied before serializing; it modifies the document in place.
        xdoc.Root.FixScripts
        xdoc.RemoveEmptyDocumentTypeDeclaration
        Dim sb As New StringBuilder
        ' XDocument.ToString omits the XML declaration, so it is written first by hand when one
        ' exists.
        If xdoc.Declaration IsNot Nothing Then sb.AppendLine(xdoc.Declaration.ToString)
        sb.Append(xdoc.ToString)
        Return sb.ToString
    End Function

    <Extension>
    Function ToXml(element As XElement) As String
        element.FixScripts()
        Return element.ToString
    End Function

    <Extension>
    Sub Save(xdoc As XDocument, file As FileInfo)
        xdoc.Save(file.FullName)
    End Sub


    <Extension>
    Function InferDataset(xml As XDocument) As DataSet
        Return xml.ToString.ToStream.InferDataset
    End Function

    <Extension>
    Function TryGet(xdoc As XDocument, path As PathString) As XElement
        ' Any exception from the path lookup, such as a missing segment or several matches, is
        ' turned into Nothing.
        Return [Try](Function() xdoc.Get(path), Nothing)
    End Function

    <Extension>
    Function [Get](xdoc As XDocument, path As PathString) As XElement
        ' The first segment must name the root element, e.g. "html/body/{h1}" requires an html
        ' root and then resolves "body/{h1}" below it.
        Dim rootName As String = path.Segments.First
        Dim newpath As PathString = String.Join("/", path.Segments.Skip(1))
        If Not rootName.EsIgualA(xdoc.Root.LocalName) Then Throw New SydadexException($"{Literals.ItemNotFoundColon} {path.ToString}") Else Return xdoc.Root.Get(newpath)
    End Function

    <Extension>
    Function [Get](element As XElement, path As PathString) As XElement
        ' An empty path ends the recursion: no first segment means the current element is the
        ' result.
        Dim firstName As String = path.Segments.FirstOrDefault
        Dim newpath As PathString = String.Join("/", path.Segments.Skip(1))
        Dim first = element.Get(firstName)
        ' Each segment is resolved by the private string overload, and the rest of the path is
        ' resolved recursively from the element found.
        If firstName.IsNullOrEmpty Then
            Return element
        ElseIf first IsNot Nothing Then
            Return first.Get(newpath)
        Else
            Throw New SydadexException($"{Literals.ItemNotFoundColon} {path.ToString}")
        End If
    End Function

    <Extension>
    Function TryGetValue(Of T)(element As XElement, path As PathString) As T
        Return CType([Try](Function() GetType(T).CreateFrom(element.Get(path).Value), Nothing), T)
    End Function

    <Extension>
    Private Function [Get](element As XElement, name As String) As XElement
        If element Is Nothing OrElse name Is Nothing Then
            Return Nothing
        ElseIf name = ".." Then
            Return element.Parent
        ElseIf name.StartsWith("{") And name.EndsWith("}") Then
            name = name.TrimStart("{"c).TrimEnd("}"c)
            Return (From i In element.Descendants Where i.LocalName.EsIgualA(name)).SingleOrDefault
        Else
            ' Plain segments match direct children by local name, and more than one match throws.
            Return (From c In element.Elements Where c.LocalName.EsIgualA(name)).SingleOrDefault
        End If
    End Function

    <Extension>
    Function SerializeSydadexXml(doc As XDocument) As String
        Return doc.ToSydadexXml.SydadexXml
    End Function

    ''' <summary>
    ''' Hay tipos de tag que si están vacíos dan error, como el Script
    ''' </summary>
    <Extension>
    Sub InitNotEmptyTag(element As XElement)
        ' Only the tags in DicNonEmptyTags are affected; any other empty element may still
        ' serialize self-closing.
        If DicNonEmptyTags.Contains(element.LocalName) Then
            NotEmptyTag(element)
        End If
    End Sub

    <Extension>
    Sub NotEmptyTag(element As XElement)
        ' Setting Value to an empty string adds an empty text node, so the element serializes as
        ' <script></script> rather than <script/>.
        If element.Nodes.Count = 0 Then element.Value = String.Empty
    End Sub

    <Extension>
    Public Function ToXmlResponseMessage(xdoc As XDocument) As HttpResponseMessage
        Dim content = ToStringContent(xdoc, MimeType.Xml, Encoding.UTF8)
        Return New HttpResponseMessage With {.Content = content}
    End Function

    <Extension>
    Public Function ToTextResponseMessage(node As XText, Optional statusCode As Net.HttpStatusCode = System.Net.HttpStatusCode.OK) As HttpResponseMessage
        Return node.Value.ToStringContent(MimeType.Text, Encoding.UTF8) _
            .ToHttpResponseMessage(statusCode)
    End Function

    <Extension>
    Public Function ToHtmlResponseMessage(xdoc As XDocument, Optional status As Net.HttpStatusCode = System.Net.HttpStatusCode.OK) As HttpResponseMessage
        ' FixScripts runs before the document is turned into text; the XML response above does not
        ' run it and keeps the default status code.
        xdoc.Root.FixScripts
        Dim content = ToStringContent(xdoc, MimeType.Html, Encoding.UTF8)
        Return New HttpResponseMessage With {.Content = content, .StatusCode = status}
    End Function

    <Extension>
    Function ToStringContent(xdoc As XDocument, contentType As MimeType, Optional encoding As Encoding = Nothing) As StringContent
        Return xdoc.RemoveEmptyDocumentTypeDeclaration.ToString.ToStringContent(contentType, encoding)
    End Function

    <Extension>
    Function RemoveEmptyDocumentTypeDeclaration(xdoc As XDocument) As XDocument
        ' Clearing the internal subset stops the doctype from carrying entity declarations into
        ' the output.
        If xdoc.DocumentType IsNot Nothing Then xdoc.DocumentType.InternalSubset = Nothing
        Return xdoc
    End Function

    <Extension>
    Function SelectNodes(xdoc As XDocument, name As String) As IEnumerable(Of XElement)
        ' Matches descendants at any depth by exact, case-sensitive local name; the query is lazy
        ' and re-runs each time it is enumerated.
        Return From i In xdoc.Descendants Where i.LocalName = name
    End Function

    <Extension>
    Function SelectNodes(elem As XElement, name As String) As IEnumerable(Of XElement)
        Return From i In elem.Descendants Where i.LocalName = name
    End Function

    <Extension>
    Function SelectNode(elem As XElement, name As String) As XElement
        Return elem.SelectNodes(name).FirstOrDefault
    End Function

    <Extension>
    Function SelectWithCss(xdoc As XDocument, css As String) As IEnumerable(Of XElement)
        Return xdoc.Root.SelectWithCss(css)
    End Function

    ''' <summary>
    ''' Aplica todos las transformaciones de texto
    ''' </summary>
    <Extension>
    Sub ApplyTransformations(xdoc As XDocument)
        SydadexXmlTransformation.Apply(xdoc)
    End Sub

    <Extension>
    Function IsHtml(xdoc As XDocument)
        Return xdoc.Root.IsHtml
    End Function

    <Extension>
    Function H1(doc As XDocument) As String
        ' Compares the full XName, so an h1 in a namespace such as XHTML is not matched, unlike
        ' the local-name lookups above.
        Return doc.Descendants.Where(Function(d As XElement) d.Name = "h1").FirstOrDefault.ReadInnerXml
    End Function

    <Extension>
    Function ToStringWithDeclaration(xdoc As XDocument) As String
        Dim sb As New StringBuilder()
        Using writer As New StringWriter(sb)
            ' Save, unlike ToString, writes the XML declaration; writing to a StringWriter
            ' declares the encoding as UTF-16.
            xdoc.Save(writer)
            Return sb.ToString()
        End Using
    End Function

    <Extension>
    Function SignXML(xdoc As XDocument, clavePrivada As XElement) As XmlDocument
        ' The key is read from the XML key format, so the element must hold the RSA key values
        ' including the private parts needed for signing.
        Dim rsa As New RSACryptoServiceProvider
        rsa.FromXmlString(clavePrivada.ToString)
        Return SignXML(xdoc.ToXmlDocument, rsa)
    End Function

    Private Function SignXML(xmldoc As XmlDocument, ClavePrivada As RSACryptoServiceProvider) As XmlDocument
        Dim signer As New SignedXml(xmldoc)
        ' Inclusive canonical XML without comments is used to normalize the document before
        ' hashing.
        signer.SignedInfo.CanonicalizationMethod = "http://www.w3.org/TR/2001/REC-xml-c14n-20010315"
        ' An empty reference URI means the signature covers the whole document.
        Dim fr = New Reference(String.Empty)
        ' The enveloped transform excludes the Signature element from the digest, so appending it
        ' afterwards does not invalidate the signature.
        fr.AddTransform(New XmlDsigEnvelopedSignatureTransform(False))
        signer.AddReference(fr)
        signer.SigningKey = ClavePrivada
        signer.ComputeSignature()
        Dim signature = signer.GetXml()
        ' The signature is attached as the last child of the root element, where IsSigned looks it
        ' up by name and namespace.
        xmldoc.DocumentElement.AppendChild(signature)
        Return xmldoc
    End Function

    <Extension>
    Function IsSigned(xmldoc As XmlDocument, clavePublica As XElement) As Boolean
        Dim rsa = New RSACryptoServiceProvider
        rsa.FromXmlString(clavePublica.ToString)
        Dim SingedXML As New SignedXml(xmldoc)
        ' Only the first Signature element in the XML-DSig namespace is checked; a document
        ' without one is reported as unsigned.
        Dim nodeList = xmldoc.GetElementsByTagName("Signature", "http://www.w3.org/2000/09/xmldsig#")
        Dim nodo = nodeList.Item(0)
        If nodo IsNot Nothing Then
            SingedXML.LoadXml(nodo)
            ' The check uses the supplied public key instead of any key information embedded in
            ' the signature.
            Return SingedXML.CheckSignature(rsa)
        Else
            Return False
        End If
    End Function




End Module
