Imports System.IO
Imports System.Reflection
Imports System.Runtime.CompilerServices
Imports System.Xml.Linq

''' <summary>
''' The Sydadex XML (formerly Crono XML) form of CML documents and of SDL objects: every XML element
''' is an ICmlElement named after its tag, with underscores read as spaces ("FOR_EACH" is the
''' element "FOR EACH", the SDL keyword or converter name); every attribute is an expression
''' ("'text'", "@variable", "SELECT ..."), and text is kept as "TEXT NODE" elements whose Text
''' attribute is the text as a literal.
''' </summary>
Public Module ExtensionesDeSydadexXml

    Public Const TextNodeName As String = "TEXT NODE"
    Private Const TextAttributeName As String = "Text"

#Region "XML to CML"

    ''' <summary>
    ''' The element tree of an XML document text. Attribute expressions are read with catalog
    ''' (it may be Nothing).
    ''' </summary>
    <Extension>
    Public Function ToSydadexXml(xml As String, Optional catalog As ICatalog = Nothing) As ICmlElement
        If String.IsNullOrWhiteSpace(xml) Then Return Nothing
        Return XElement.Parse(xml.Trim(), LoadOptions.None).ToSydadexXml(catalog)
    End Function

    <Extension>
    Public Function ToCronoXml(xml As String, Optional catalog As ICatalog = Nothing) As ICmlElement
        Return xml.ToSydadexXml(catalog)
    End Function

    <Extension>
    Public Function ToSydadexXml(doc As XDocument, Optional catalog As ICatalog = Nothing) As ICmlElement
        Return doc?.Root.ToSydadexXml(catalog)
    End Function

    <Extension>
    Public Function ToSydadexXml(element As XElement, Optional catalog As ICatalog = Nothing) As ICmlElement
        If element Is Nothing Then Return Nothing
        Dim cml As New CmlElement With {
            .Name = element.Name.LocalName.Replace("_", " "),
            .Attributes = New StringDictionary(Of IExpression)
        }
        For Each att In element.Attributes
            If att.IsNamespaceDeclaration Then Continue For
            cml.Attributes(att.Name.LocalName) = AttributeExpression(att.Value, catalog)
        Next
        Dim items As New List(Of ICmlElement)
        For Each node In element.Nodes
            If TypeOf node Is XElement Then
                items.Add(DirectCast(node, XElement).ToSydadexXml(catalog))
            ElseIf TypeOf node Is XText Then
                ' XCData is an XText too. Whitespace between elements is layout, not content.
                Dim text = DirectCast(node, XText).Value
                If Not String.IsNullOrWhiteSpace(text) Then items.Add(NewTextNode(text))
            End If
        Next
        cml.Items = items
        Return cml
    End Function

    <Extension>
    Public Function ToCronoXml(element As XElement, Optional catalog As ICatalog = Nothing) As ICmlElement
        Return element.ToSydadexXml(catalog)
    End Function

    ''' <summary>
    ''' A "TEXT NODE" element that writes text as it is.
    ''' </summary>
    Public Function NewTextNode(text As String) As CmlElement
        Dim node As New CmlElement With {.Name = TextNodeName, .Attributes = New StringDictionary(Of IExpression), .Items = New List(Of ICmlElement)}
        node.Attributes.Add(TextAttributeName, text.SydadexSerialize.ToExpression)
        Return node
    End Function

    ''' <summary>
    ''' The expression an attribute text stands for. Plain words, names and paths of HTML
    ''' attributes ("container", "page.html", "/css/site.css", "#top", "river/C%C3%A1diz.html") and texts that are no
    ''' valid expression are taken as literals; "'text'", "@variable", numbers, TRUE/FALSE/NULL,
    ''' function calls and queries are expressions.
    ''' </summary>
    Private Function AttributeExpression(value As String, catalog As ICatalog) As IExpression
        If String.IsNullOrWhiteSpace(value) OrElse IsPlainText(value) Then Return value.SydadexSerialize.ToExpression
        Try
            Return value.ToExpression(catalog)
        Catch ex As Exception
            Return value.SydadexSerialize.ToExpression
        End Try
    End Function

    Private ReadOnly PlainText As New Text.RegularExpressions.Regex("^(?!(?i:true|false|null)$)[#/.]?[A-Za-z_][\w\-./#:%]*$")

    Private Function IsPlainText(value As String) As Boolean
        Return PlainText.IsMatch(value.Trim)
    End Function

    ''' <summary>
    ''' The header of a Sydadex XML file (the YAML header without its fences): one setting a line,
    ''' "key=expression" as AddSydadexXmlHeader writes it, or "key: value" in YAML style. Values
    ''' are read like attributes (plain words and paths as texts). Blank lines and "#" comments are
    ''' skipped; a line that is neither throws, naming the file by its localizator.
    ''' </summary>
    <Extension>
    Public Function ReadExpressionDictionaryHeader(header As String, Optional localizator As Object = Nothing) As ExpressionDictionary
        If header Is Nothing Then Return Nothing
        Dim dic As New ExpressionDictionary
        For Each rawLine In header.Split({ControlChars.Cr, ControlChars.Lf}, StringSplitOptions.RemoveEmptyEntries)
            Dim line = rawLine.Trim
            If line.Length = 0 OrElse line.StartsWith("#") OrElse line = "---" Then Continue For
            Dim eq = line.IndexOf("="c)
            Dim colon = line.IndexOf(":"c)
            Dim sep = If(eq < 0, colon, If(colon < 0, eq, Math.Min(eq, colon)))
            If sep <= 0 Then Throw New SydadexException($"{localizator}: {line}")
            Dim key = Identifier.Unbracket(line.Substring(0, sep).Trim)
            dic(key) = AttributeExpression(line.Substring(sep + 1).Trim, Nothing)
        Next
        Return dic
    End Function

    ''' <summary>
    ''' The header text of a Sydadex XML file for the settings of dic, one "key=expression" line
    ''' each, as ReadExpressionDictionaryHeader reads it back (without the "---" fences).
    ''' </summary>
    <Extension>
    Public Function SydadexXmlHeader(dic As ExpressionDictionary) As String
        If dic Is Nothing Then Return Nothing
        Return String.Join(Environment.NewLine, dic.Where(Function(kv) kv.Value IsNot Nothing).Select(Function(kv) $"{kv.Key.EncorchetaSiToca}={kv.Value.SydadexSql}"))
    End Function

    <Extension>
    Public Function ReadSydadexXml(file As FileInfo) As ICmlElement
        Return IO.File.ReadAllText(file.FullName).RemoveYamlHeader().ToSydadexXml(Nothing)
    End Function

    <Extension>
    Public Function ReadCronoXml(file As FileInfo) As ICmlElement
        Return file.ReadSydadexXml()
    End Function

    ''' <summary>
    ''' The object (a component group, an action...) a Sydadex XML file describes.
    ''' </summary>
    <Extension>
    Public Function ReadSydadexXml(Of T)(file As FileInfo) As T
        Return file.ReadSydadexXml().CreateInstance(Of T)(Nothing)
    End Function

#End Region

#Region "CML to XML"

    ''' <summary>
    ''' The XML element of cml: the inverse of ToSydadexXml.
    ''' </summary>
    <Extension>
    Public Function ToXElement(cml As ICmlElement) As XElement
        Dim e As New XElement(cml.Name.Trim.Replace(" ", "_").ToXName)
        For Each att In cml.Attributes.EmptyIfNull
            If att.Value Is Nothing Then Continue For
            e.Add(New XAttribute(att.Key.ToXName, att.Value.SydadexSql))
        Next
        For Each item In cml.Items.EmptyIfNull
            If item.Is(TextNodeName) AndAlso item.Attributes?.ContainsKey(TextAttributeName) AndAlso item.Attributes(TextAttributeName).IsConstant Then
                e.Add(New XText(CStr(item.Attributes(TextAttributeName).ConstantValue)))
            Else
                e.Add(item.ToXElement)
            End If
        Next
        Return e
    End Function

    <Extension>
    Public Function SydadexXml(cml As ICmlElement) As String
        Return cml.ToXElement.ToString
    End Function

    <Extension>
    Public Function CronoXml(cml As ICmlElement) As String
        Return cml.SydadexXml
    End Function

#End Region

#Region "CML to objects"

    ''' <summary>
    ''' The object cml describes: the class whose SDL keyword is the element name (or T itself),
    ''' built with its constructor that takes the element when it has one; otherwise each attribute
    ''' (evaluated with engine, which may be Nothing for constants) sets the property of that name
    ''' and the child elements, built the same way, fill the Content property (or Items).
    ''' </summary>
    <Extension>
    Public Function CreateInstance(Of T)(cml As ICmlElement, Optional engine As EngineContext = Nothing) As T
        Return CType(CreateInstance(cml, GetType(T), engine), T)
    End Function

    Public Function CreateInstance(cml As ICmlElement, expected As Type, engine As EngineContext) As Object
        If cml Is Nothing Then Return Nothing
        Dim t = InstanceType(cml.Name, expected)
        Dim byElement = t.GetConstructor(BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.Instance, Nothing, {GetType(ICmlElement)}, Nothing)
        If byElement IsNot Nothing Then Return byElement.Invoke({cml})

        Dim obj = Activator.CreateInstance(t, nonPublic:=True)
        Dim props = t.GetProperties(BindingFlags.Public Or BindingFlags.Instance).Where(Function(p) p.GetIndexParameters.Length = 0).ToList
        For Each att In cml.Attributes.EmptyIfNull
            Dim p = props.FirstOrDefault(Function(pp) SameName(pp.Name, att.Key))
            If p Is Nothing OrElse Not p.CanWrite OrElse att.Value Is Nothing Then Continue For
            p.SetValue(obj, AttributeValue(att.Value, p.PropertyType, engine))
        Next

        Dim children = cml.Items.EmptyIfNull.ToList
        If children.Count > 0 Then
            Dim content = If(props.FirstOrDefault(Function(p) p.IsDefined(GetType(ContentAttribute), True)), props.FirstOrDefault(Function(p) p.Name = "Items"))
            If content Is Nothing Then Throw New SydadexException(String.Format(Language.Literals.PropertyParameterBetweenQuotesNotFoundInObjectOfTypeParameterBetweenQuotes, "Items", t.Name))
            Dim itemType = If(SdlSerializer.ItemTypeOf(content.PropertyType), GetType(Object))
            Dim list = DirectCast(Activator.CreateInstance(GetType(List(Of )).MakeGenericType(itemType)), IList)
            For Each child In children
                list.Add(CreateInstance(child, itemType, engine))
            Next
            SetList(obj, content, list, itemType)
        End If
        Return obj
    End Function

    ''' <summary>
    ''' The value of an attribute expression as T, or the default of T when it does not convert. An
    ''' ExpressionDictionary is read from the text of the expression: "name = expression" pairs
    ''' separated by ";" or "," and optionally enclosed in parentheses ("(id = @id, page = 2)").
    ''' </summary>
    <Extension>
    Public Function TryConvertTo(Of T)(exp As IExpression) As T
        If exp Is Nothing Then Return Nothing
        Try
            If GetType(T) Is GetType(ExpressionDictionary) Then
                Dim text = CStr(If(exp.IsConstant, exp.ConstantValue, exp.SydadexSql)).Trim
                If text.StartsWith("(") AndAlso text.EndsWith(")") Then text = text.Substring(1, text.Length - 2)
                Return CType(CObj(SplitOutsideQuotes(text).ToExpressionDictionary), T)
            End If
            Return ExtensionesDeIExpression.ConvertValue(Of T)(If(exp.IsConstant, exp.ConstantValue, exp.Evaluate(Of Object)(CType(Nothing, EngineContext))))
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' The text with its "," separators outside quotes and parentheses turned into ";".
    ''' </summary>
    Private Function SplitOutsideQuotes(text As String) As String
        Dim sb As New Text.StringBuilder
        Dim inQuotes = False
        Dim depth = 0
        For Each c In text
            If c = "'"c Then inQuotes = Not inQuotes
            If Not inQuotes Then
                If c = "("c Then depth += 1
                If c = ")"c Then depth -= 1
                If c = ","c AndAlso depth = 0 Then
                    sb.Append(";"c)
                    Continue For
                End If
            End If
            sb.Append(c)
        Next
        Return sb.ToString
    End Function

    ''' <summary>
    ''' The class of the product named by keyword and assignable to expected, or expected itself
    ''' when it can be built.
    ''' </summary>
    Private Function InstanceType(keyword As String, expected As Type) As Type
        Dim named = CurrentDomain.DeserializationSdlType(keyword)
        If named IsNot Nothing AndAlso Not named.IsInterface AndAlso Not named.IsAbstract AndAlso (expected Is Nothing OrElse expected.IsAssignableFrom(named)) Then Return named
        If expected IsNot Nothing AndAlso expected.IsClass AndAlso Not expected.IsAbstract Then Return expected
        Throw New SydadexException($"{Language.Literals.ItemNotFoundColon} {keyword}")
    End Function

    ''' <summary>
    ''' Names match ignoring case, spaces and underscores, so TARGET_SCHEMA sets TargetSchema.
    ''' </summary>
    Private Function SameName(propertyName As String, attributeName As String) As Boolean
        Return String.Equals(propertyName.Replace("_", ""), attributeName.Replace("_", "").Replace(" ", ""), StringComparison.OrdinalIgnoreCase)
    End Function

    Private Function AttributeValue(exp As IExpression, target As Type, engine As EngineContext) As Object
        ' Expression properties keep the expression itself, to be evaluated when they are used.
        If GetType(IExpression).IsAssignableFrom(target) AndAlso target.IsAssignableFrom(exp.GetType) Then Return exp
        If GetType(IExpression).IsAssignableFrom(target) Then Return target.CreateFrom(exp, Nothing)
        Dim value As Object = If(exp.IsConstant, exp.ConstantValue, exp.Evaluate(Of Object)(engine))
        Return ConvertValue(value, target)
    End Function

    Private Function ConvertValue(value As Object, target As Type) As Object
        If value Is Nothing OrElse value Is DBNull.Value Then Return Nothing
        If target.IsInstanceOfType(value) Then Return value
        Dim underlying = If(Nullable.GetUnderlyingType(target), target)
        If underlying.IsEnum Then Return [Enum].Parse(underlying, value.ToString, True)
        If underlying Is GetType(FileInfo) Then Return New FileInfo(value.ToString)
        If underlying Is GetType(DirectoryInfo) Then Return New DirectoryInfo(value.ToString)
        If underlying Is GetType(Uri) Then Return New Uri(value.ToString, UriKind.RelativeOrAbsolute)
        If TypeOf value Is IConvertible AndAlso GetType(IConvertible).IsAssignableFrom(underlying) Then
            Return Convert.ChangeType(value, underlying, Globalization.CultureInfo.InvariantCulture)
        End If
        Dim itemType = SdlSerializer.ItemTypeOf(target)
        If itemType IsNot Nothing AndAlso TypeOf value Is IEnumerable AndAlso Not TypeOf value Is String Then
            Dim list = DirectCast(Activator.CreateInstance(GetType(List(Of )).MakeGenericType(itemType)), IList)
            For Each item In DirectCast(value, IEnumerable)
                list.Add(ConvertValue(item, itemType))
            Next
            Return If(target.IsArray, ToArray(list, itemType), list)
        End If
        Return target.CreateFrom(value, Nothing)
    End Function

    Private Function ToArray(list As IList, itemType As Type) As Array
        Dim arr = Array.CreateInstance(itemType, list.Count)
        list.CopyTo(arr, 0)
        Return arr
    End Function

    Private Sub SetList(obj As Object, p As PropertyInfo, list As IList, itemType As Type)
        If p.PropertyType.IsArray Then
            p.SetValue(obj, ToArray(list, itemType))
        ElseIf p.CanWrite AndAlso p.PropertyType.IsAssignableFrom(list.GetType) Then
            p.SetValue(obj, list)
        Else
            ' A list without setter (or of another class) is filled in place.
            Dim existing = TryCast(p.GetValue(obj), IList)
            If existing Is Nothing Then Throw New SydadexException(String.Format(Language.Literals.PropertyParameterBetweenQuotesNotFoundInObjectOfTypeParameterBetweenQuotes, p.Name, obj.GetType.Name))
            For Each item In list
                existing.Add(item)
            Next
        End If
    End Sub

#End Region

End Module
